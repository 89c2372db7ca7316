Imports System.ComponentModel

Namespace welneVia
Partial Class Excel_Export_FORM
    Inherits System.Windows.Forms.Form
	
	#Region "Windows Form Designer generated code"
	
	''' <summary>
	''' Disposes resources used by the form.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub
	
	Private components As IContainer
	Private Label_Top As System.Windows.Forms.Label
	Private Label_Percent As System.Windows.Forms.Label
	Private Button_Cancel As System.Windows.Forms.Button
	Private ProgressBar_Export As System.Windows.Forms.ProgressBar

	
	''' <summary>
	''' This method is required for Windows Forms designer support.
	''' Do not change the method contents inside the source code editor. The Forms designer might
	''' not be able to load this method if it was changed manually.
	''' </summary>
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = new System.ComponentModel.ComponentResourceManager(GetType(Excel_Export_FORM))
		Me.ProgressBar_Export = New System.Windows.Forms.ProgressBar()
		Me.Label_Percent = New System.Windows.Forms.Label()
		Me.Button_Cancel = New System.Windows.Forms.Button()
		Me.Label_Top = New System.Windows.Forms.Label()
		Me.SuspendLayout
		'
		'ProgressBar_Export
		'
		resources.ApplyResources(Me.ProgressBar_Export, "ProgressBar_Export")
		Me.ProgressBar_Export.Name = "ProgressBar_Export"
		Me.ProgressBar_Export.Style = System.Windows.Forms.ProgressBarStyle.Continuous
		'
		'Label_Percent
		'
		resources.ApplyResources(Me.Label_Percent, "Label_Percent")
		Me.Label_Percent.Name = "Label_Percent"
		'
		'Button_Cancel
		'
		Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		resources.ApplyResources(Me.Button_Cancel, "Button_Cancel")
		Me.Button_Cancel.Name = "Button_Cancel"
		Me.Button_Cancel.UseVisualStyleBackColor = true
		AddHandler Button_Cancel.Click, AddressOf Me.Button_CancelClick
		'
		'Label_Top
		'
		resources.ApplyResources(Me.Label_Top, "Label_Top")
		Me.Label_Top.Name = "Label_Top"
		'
		'Excel_Export_FORM
		'
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.Button_Cancel
		Me.Controls.Add(Me.Label_Top)
		Me.Controls.Add(Me.Button_Cancel)
		Me.Controls.Add(Me.Label_Percent)
		Me.Controls.Add(Me.ProgressBar_Export)
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = false
		Me.MinimizeBox = false
		Me.Name = "Excel_Export_FORM"
		Me.TopMost = true
		AddHandler Load, AddressOf Me.Excel_Export_FORMLoad
		AddHandler FormClosing, AddressOf Me.Excel_Export_FORMFormClosing
		Me.ResumeLayout(false)
	End Sub
	#End Region
End Class
End Namespace
