' Lets the user pick a phase, a type and an Excel file for an import. The caller fills both combo
' boxes through SetFormValue, and the chosen path ends up in TextBox_ExcelLocation.
Namespace welneVia
Public Class Excel_ImportRoom_FORM

    ' ui language
    Sub New()
        ' The UI culture is set before InitializeComponent so that the form's localized resources
        ' are loaded in the lang_NAME language.
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang_NAME)
        InitializeComponent()
    End Sub

    ' handles setting form values
    Public Sub SetFormValue(ByVal my_Phsae_AllNames As System.Array, ByVal my_Type_AllNames As System.Array)

        ComboBox_Phases.Items.AddRange(my_Phsae_AllNames)
        ' The last phase is preselected. For an empty array, GetUpperBound(0) is -1, which leaves
        ' no phase selected.
        ComboBox_Phases.SelectedIndex = my_Phsae_AllNames.GetUpperBound(0)

        ComboBox_Types.Items.AddRange(my_Type_AllNames)
        ' The first type is preselected, so at least one type name is expected.
        ComboBox_Types.SelectedIndex = 0

    End Sub

    ' define file name(s) to import the excel file(s)
    Sub Button_OpenClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button_Open.Click

        OpenFileDialog.Title = "welneVia - Open Excel File"
        OpenFileDialog.Filter = "All Excel Spreadsheets (*.xls;*.xlsx)|*.xls;*.xlsx|Excel Spreadsheets (*.xls)|*.xls|Excel Spreadsheets x (*.xlsx)|*.xlsx|AllFiles (*.*)|*.*"
        ' FilterIndex counts from 1, so the combined *.xls;*.xlsx filter is the default.
        OpenFileDialog.FilterIndex = 1
        ' If the dialog is cancelled, the text box keeps its previous path.
        If OpenFileDialog.ShowDialog() <> System.Windows.Forms.DialogResult.OK Then Exit Sub

        Dim my_FileName As String
        my_FileName = OpenFileDialog.FileName

        TextBox_ExcelLocation.Text = my_FileName

    End Sub

End Class
End Namespace
