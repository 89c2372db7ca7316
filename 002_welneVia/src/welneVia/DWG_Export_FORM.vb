' Collects DWG export options for a Revit command in a Windows Forms dialog: which views or sheets
' to export, the output folder and an optional printer. After construction, SetFormValue fills the
' controls from stored setting strings and a printer list. It also keeps the command data that the
' Select button later passes to a second selection dialog. The view and sheet sets checked in that
' dialog are copied back here and exposed through read-only properties.
Imports System.Windows.Forms

Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports ComboBox = System.Windows.Forms.ComboBox

Namespace welneVia
Partial Public Class DWG_Export_FORM
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Set by SetFormValue; Button_SelectClick needs it to open the selection dialog.
	''' </summary>
	Dim my_commandData As ExternalCommandData
	Dim my_CheckedViewSET As ViewSet = New ViewSet
	Dim my_CheckedSheetSET As ViewSet = New ViewSet

	Public Sub New()
		' The UI culture is set before InitializeComponent so that localized resources load in the
		' culture named by lang_NAME.
		System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang_NAME)
		InitializeComponent()
	End Sub

	Public Sub SetFormValue(ByVal commandData As ExternalCommandData, _
	  ByVal my_xml_Set_ViewSheetToExport As String, ByVal my_xml_Set_FolderName As String, _
	  ByVal my_Printers As Printing.PrinterSettings.StringCollection)

		' initial export options form entries
		my_commandData = commandData
		Button_Select.Enabled = False
		' This is the default, so a stored value outside "1" to "5" (for example "" or "7") leaves
		' option 4 checked.
		RadioButton_4.Checked = True
		If my_xml_Set_ViewSheetToExport = "1" Then RadioButton_1.Checked = True
		If my_xml_Set_ViewSheetToExport = "2" Then RadioButton_2.Checked = True
		If my_xml_Set_ViewSheetToExport = "3" Then RadioButton_3.Checked = True
		If my_xml_Set_ViewSheetToExport = "4" Then RadioButton_4.Checked = True
		' The colon puts both statements under the If, so the Select button is enabled only for
		' "5".
		If my_xml_Set_ViewSheetToExport = "5" Then RadioButton_5.Checked = True : Button_Select.Enabled = True
		TextBox_Folder.Text = my_xml_Set_FolderName

		' printer
		CheckBox_Printer.Checked = False
		For i As Integer = 0 To my_Printers.Count - 1
			ComboBox_Printer.Items.Add(my_Printers(i))
		Next
		If my_Printers.Count > 0 Then ComboBox_Printer.SelectedIndex = 0
		' With no printers the checkbox is disabled, so the combo box, which has no selected item,
		' cannot be enabled.
		If my_Printers.Count < 1 Then
			CheckBox_Printer.Checked = False
			CheckBox_Printer.Enabled = False
		End If

	End Sub

	''' <summary>
	''' Empty until the selection dialog has been closed with OK.
	''' </summary>
	Public ReadOnly Property P_my_CheckedViewSET() As ViewSet
		Get
			Return my_CheckedViewSET
		End Get
	End Property

	Public ReadOnly Property P_my_CheckedSheetSET() As ViewSet
		Get
			Return my_CheckedSheetSET
		End Get
	End Property

	Sub RadioButton_5CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
		If RadioButton_5.Checked = True Then
			Button_Select.Enabled = True
		Else
			Button_Select.Enabled = False
		End If
	End Sub

	Sub Button_SelectClick(ByVal sender As Object, ByVal e As EventArgs)
		Dim DWG_ExportSelection_FORM_instance As New DWG_ExportSelection_FORM
		With DWG_ExportSelection_FORM_instance
			.SetFormValue(my_commandData)
			.ShowDialog()
		End With
		' Both sets are replaced only when the selection dialog closes with OK; a cancel keeps the
		' earlier choice.
		If DWG_ExportSelection_FORM_instance.DialogResult = System.Windows.Forms.DialogResult.OK Then
			my_CheckedViewSET = DWG_ExportSelection_FORM_instance.P_my_CheckedViewSET
			my_CheckedSheetSET = DWG_ExportSelection_FORM_instance.P_my_CheckedSheetSET
		End If
		' ShowDialog does not dispose the form, so it is disposed here after its sets have been
		' read.
		DWG_ExportSelection_FORM_instance.Dispose()
	End Sub

	Sub Button_FolderClick(ByVal sender As Object, ByVal e As EventArgs)
		With FolderBrowserDialog
			.Description = "Please select output folder for DWG files."
			.ShowNewFolderButton = True
			.RootFolder = Environment.SpecialFolder.MyComputer
			' The browser opens at the folder currently typed, if any.
			.SelectedPath = TextBox_Folder.Text
		End With
		If FolderBrowserDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
			TextBox_Folder.Text = FolderBrowserDialog.SelectedPath
		End If

	End Sub

	Sub CheckBox_PrinterCheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
		If CheckBox_Printer.Checked = True Then
			ComboBox_Printer.Enabled = True
		Else
			ComboBox_Printer.Enabled = False
		End If
	End Sub

End Class
End Namespace
