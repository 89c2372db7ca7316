' Shows the CAD entries found by ManageImportedCAD in a list and lets the user pick rows to
' delete. SetFormValue fills ListView_Dwg from the string table, one item per column, and sorts it
' by name. Column clicks re-sort by the clicked column, Resize keeps the list and buttons laid
' out, and Cancel closes the form. The caller reads DialogResult and the selected items' text
' after ShowDialog returns.
Namespace welneVia
Public Class ManageImportedCAD_FORM

    ' ui language
    Sub New()
        ' The culture is set before InitializeComponent so that localized resources follow
        ' lang_NAME.
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang_NAME)
        InitializeComponent()
    End Sub

    ' handles setting form values
    Public Sub SetFormValue(ByVal RevitDocument As Autodesk.Revit.DB.Document, ByVal my_AllDwg_info As System.Array)

        Dim j_all As Integer
        ' UBound of dimension 2 is the number of filled columns, because the table keeps one empty
        ' trailing column. The loop therefore stops at j_all-1. With no entries UBound is 0 and
        ' nothing is added.
        j_all = UBound(my_AllDwg_info, 2)

        For j = 0 To j_all - 1 Step 1
            ' The item text is the element Id, which the caller parses back with Val to delete the
            ' element.
            ListView_Dwg.Items.Add(my_AllDwg_info(0, j))
            ListView_Dwg.Items(j).SubItems.Add(my_AllDwg_info(1, j))
            ListView_Dwg.Items(j).SubItems.Add(my_AllDwg_info(2, j))
            ListView_Dwg.Items(j).SubItems.Add(my_AllDwg_info(3, j))
            ListView_Dwg.Items(j).SubItems.Add(my_AllDwg_info(4, j))
        Next j

        ' Column index 2 is the name column, so the list starts out sorted by name.
        Call mySUB_ListViewSort(ListView_Dwg, 2)

    End Sub


    ' handles dwg list - doubleclick list entry
    Sub ListView_DwgDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ListView_Dwg.DoubleClick
    End Sub

    ' resize the list and form variables
    Sub ManageImportedCAD_FORMResize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize

        ListView_Dwg.Width = Me.Width - 32
        ListView_Dwg.Height = Me.Height - 90

        Button_Delete.Top = Me.Height - 69
        Button_Cancel.Top = Me.Height - 69

        ' The buttons are placed relative to a 550-pixel reference width. Example: at width 750,
        ' (750-550)/2 = 100, so Delete sits at 250 and Cancel at 425.
        Button_Delete.Left = ((Me.Width - 550) / 2) + 150
        Button_Cancel.Left = ((Me.Width - 550) / 2) + 325

    End Sub

    ' handles sort of column by click
    Sub ListView_DwgColumnClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ColumnClickEventArgs) Handles ListView_Dwg.ColumnClick
        mySUB_ListViewSort(ListView_Dwg, e.Column)
    End Sub

    ' handles buton cancel
    Sub Button_CancelClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Cancel.Click
        ' Closing a modal form this way returns DialogResult.Cancel, so the caller deletes
        ' nothing.
        Me.Close()
    End Sub

End Class
End Namespace
