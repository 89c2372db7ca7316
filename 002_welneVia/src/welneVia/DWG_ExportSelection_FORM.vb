Imports System.Windows.Forms

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Namespace welneVia
Partial Public Class DWG_ExportSelection_FORM
	Inherits System.Windows.Forms.Form

	' views and sheets in the order of the two lists
	Dim my_Views As New List(Of Autodesk.Revit.DB.View)
	Dim my_Sheets As New List(Of Autodesk.Revit.DB.View)

	Public Sub New()
		System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang_NAME)
		InitializeComponent()
	End Sub

	''' <summary>
	''' Lists the printable views and the sheets of the active document, split as DWG_Export
	''' splits them.
	''' </summary>
	Public Sub SetFormValue(ByVal commandData As ExternalCommandData)
		Dim myFilteredElements As New FilteredElementCollector(commandData.Application.ActiveUIDocument.Document)
		myFilteredElements.WherePasses(New ElementIsElementTypeFilter(True))
		For Each el As Element In myFilteredElements
			If TypeOf el Is Autodesk.Revit.DB.View Then
				Dim myView As Autodesk.Revit.DB.View = el
				If myView.ViewType = Autodesk.Revit.DB.ViewType.DrawingSheet Then
					my_Sheets.Add(myView)
					CheckedListBox_Sheets.Items.Add(myView.Name)
				ElseIf myView.CanBePrinted = True Then
					my_Views.Add(myView)
					CheckedListBox_Views.Items.Add(myView.Name)
				End If
			End If
		Next
	End Sub

	''' <summary>
	''' The checked views; empty unless the dialog was closed with OK.
	''' </summary>
	Public ReadOnly Property P_my_CheckedViewSET() As ViewSet
		Get
			Return myFUNCTION_CheckedSet(CheckedListBox_Views, my_Views)
		End Get
	End Property

	Public ReadOnly Property P_my_CheckedSheetSET() As ViewSet
		Get
			Return myFUNCTION_CheckedSet(CheckedListBox_Sheets, my_Sheets)
		End Get
	End Property

	Private Function myFUNCTION_CheckedSet(ByVal my_List As CheckedListBox, ByVal my_AllViews As List(Of Autodesk.Revit.DB.View)) As ViewSet
		Dim myViewSet As New ViewSet
		If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
			For Each i As Integer In my_List.CheckedIndices
				myViewSet.Insert(my_AllViews(i))
			Next
		End If
		Return myViewSet
	End Function

End Class
End Namespace
