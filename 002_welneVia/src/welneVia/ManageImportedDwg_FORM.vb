' Fills a list view with rows of four fields taken from a two-dimensional array and keeps the list
' and two buttons laid out as the form is resized. A caller fills it through SetFormValue,
' clicking a column header passes that column's index to the shared sort routine, and Cancel
' closes the form.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

Imports System.Threading
Imports System.Globalization

Imports System.Data.OleDb

Namespace welneVia
Partial Public Class ManageImportedDwg_FORM
	Public Sub New()
		' The UI culture is set before InitializeComponent so that localized form resources load
		' in the chosen language.
		Thread.CurrentThread.CurrentUICulture = New CultureInfo(aaa_Definition.lang_NAME)
		InitializeComponent()
	End Sub
	
	''' <summary>
	''' Each index on the array's second dimension gives one row: element 0 becomes the item text
	''' and elements 1 to 3 its subitems. Items(Ux) assumes the list starts empty.
	''' </summary>
	Public Sub SetFormValue(ByVal RevitDocument As Autodesk.Revit.Document, ByVal my_AllDwg_info As Array)
		Dim Ux As Integer = 0
		For Ux = 0 To UBound(my_AllDwg_info, 2) - 1
			ListView_Dwg.Items.Add(my_AllDwg_info(0, Ux))
			ListView_Dwg.Items(Ux).SubItems.Add(my_AllDwg_info(1, Ux))
			ListView_Dwg.Items(Ux).SubItems.Add(my_AllDwg_info(2, Ux))
			ListView_Dwg.Items(Ux).SubItems.Add(my_AllDwg_info(3, Ux))
		Next Ux
		aaa_Modules.mySUB_ListViewSort(ListView_Dwg, 2)
	End Sub
	
	Sub ListView_DwgDoubleClick(sender As Object, e As EventArgs)
		
	End Sub
	
	Sub ManageImportedDwg_FORMResize(sender As Object, e As EventArgs)
		Dim formHEIGHT As Integer = Me.Height
		Dim formWIDTH As Integer = Me.Width
		
		Dim new_ListView_Dwg_width As Integer = formWIDTH - 32
		Dim new_ListView_Dwg_height As Integer = formHEIGHT - 91
		ListView_Dwg.Width = new_ListView_Dwg_width
		ListView_Dwg.Height = new_ListView_Dwg_height
		
		Dim new_BUTTON_top As Integer = formHEIGHT - 69
		Dim new_BUTTON_left As Integer
		Button_Delete.Top = new_BUTTON_top
		Button_Cancel.Top = new_BUTTON_top
		
		' The buttons stay centred around a 500-pixel layout: at width 500, Delete sits at 125 and
		' Cancel at 300; at width 700, at 225 and 400.
		new_BUTTON_left = CInt((formWIDTH - 500) / 2 + 125)
		Button_Delete.Left = new_BUTTON_left
		new_BUTTON_left = CInt((formWIDTH - 500) / 2 + 300)
		Button_Cancel.Left = new_BUTTON_left
	End Sub
	
	Sub ListView_DwgColumnClick(sender As Object, e As System.Windows.Forms.ColumnClickEventArgs)
		aaa_Modules.mySUB_ListViewSort(ListView_Dwg, e.Column)
	End Sub
	
	Sub Button_CancelClick(sender As Object, e As EventArgs)
		Me.Close()
	End Sub
	
End Class
End Namespace
