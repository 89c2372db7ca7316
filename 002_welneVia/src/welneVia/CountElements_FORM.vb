' Dialog that shows the four area totals with their unit and one list row per element name,
' holding a row number, the count and the name; SetFormValue fills it before it is shown.
Imports System
Imports System.Collections.Generic

Namespace welneVia

Public Class CountElements_FORM

	''' <summary>
	''' The UI culture is set before InitializeComponent so the form's resources load for lang_NAME;
	''' it stays set on the current thread afterwards.
	''' </summary>
	Public Sub New
		
		' Das System unterstützt den InitializeComponent-Aufruf.
		System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang_NAME)

		InitializeComponent
	End Sub
	
	Public Sub SetFormValue(ByVal SelectionLabel As String, ByVal AreaSummaries As System.Array, _
	                        ByVal UnitName As String, ByVal DictElements As Dictionary (Of String,Integer))
		
		' Name of element from selection
		Label_Selection.Text = SelectionLabel

		TextBox_Wall.Text = AreaSummaries(1)
		TextBox_Room.Text = AreaSummaries(2)
		TextBox_Floor.Text = AreaSummaries(3)
		TextBox_Roof.Text = AreaSummaries(4)
		
		Label_Unit1.Text = UnitName
		Label_Unit2.Text = UnitName
		Label_Unit3.Text = UnitName
		Label_Unit4.Text = UnitName

		' ***** COUNT NUMBER OF TYPE *****
		Dim i As integer = 0
		Dim i_all As integer = 0
		
		' Items(i) is the row just appended, since i counts the rows, and the counts add up to the
		' total shown below the list.
		For Each entry In DictElements

			ListView_Element.Items.Add ( i + 1 )
			ListView_Element.Items(i).SubItems.Add ( entry.Value.ToString )
			ListView_Element.Items(i).SubItems.Add ( entry.Key )
			
			i_all = i_all + entry.Value
			i += 1
		
		Next
				
		TextBox_ElementSum.Text = i_all.ToString
		
		' SORT LISTVIEW BY COLUMN CLICKED
		mySUB_ListViewSort ( ListView_Element, 1 )
		
	End Sub
	
	''' <summary>
	''' Fixed offsets keep controls in place on resize, so a width of 780 puts the OK button at (780
	''' - 580) / 2 + 255 = 355.
	''' </summary>
	Public Sub CountElements_FORMResize(sender As Object, e As EventArgs)
		GroupBox_3.Width = Me.Width - 260
		GroupBox_3.Height = Me.Height - 95
		
		ListView_Element.Width = Me.Width - 290
		ListView_Element.Height = Me.Height - 150
		ListView_Element.Columns(2).Width = Me.Width - 385

		TextBox_ElementSum.Top = Me.Height - 126
		label5.Top = Me.Height - 123
		
		button_OK.Top = Me.Height - 70
		button_OK.Left = (Me.Width - 580) / 2 + 255
	End Sub
	
	Public Sub ListView_ElementColumnClick(ByVal sender As Object, ByVal e As ColumnClickEventArgs)
		' SORT LISTVIEW BY COLUMN CLICKED
		mySUB_ListViewSort (ListView_Element, e.Column)
	End Sub

	' CLICKED OK
	Public Sub Button_OKClick(ByVal sender As Object, ByVal e As EventArgs)
		Me.Close()
	End Sub

End Class

End Namespace
