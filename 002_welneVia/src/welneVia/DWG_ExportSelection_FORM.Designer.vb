Imports System.Windows.Forms
Imports System.Drawing
Namespace welneVia
Partial Class DWG_ExportSelection_FORM
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Designer variable used to keep track of non-visual components.
	''' </summary>
	Private components As System.ComponentModel.IContainer

	''' <summary>
	''' Disposes resources used by the form.
	''' </summary>
	''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
			If components IsNot Nothing Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private Sub InitializeComponent()
		Me.Button_OK = New System.Windows.Forms.Button
		Me.Button_Cancel = New System.Windows.Forms.Button
		Me.GroupBox_Views = New System.Windows.Forms.GroupBox
		Me.CheckedListBox_Views = New System.Windows.Forms.CheckedListBox
		Me.GroupBox_Sheets = New System.Windows.Forms.GroupBox
		Me.CheckedListBox_Sheets = New System.Windows.Forms.CheckedListBox
		Me.GroupBox_Views.SuspendLayout()
		Me.GroupBox_Sheets.SuspendLayout()
		Me.SuspendLayout()
		' 
		' Button_OK
		' 
		Me.Button_OK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Button_OK.Location = New System.Drawing.Point(140, 294)
		Me.Button_OK.Name = "Button_OK"
		Me.Button_OK.Size = New System.Drawing.Size(75, 23)
		Me.Button_OK.TabIndex = 2
		Me.Button_OK.Text = "OK"
		Me.Button_OK.UseVisualStyleBackColor = True
		' 
		' Button_Cancel
		' 
		Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Button_Cancel.Location = New System.Drawing.Point(239, 294)
		Me.Button_Cancel.Name = "Button_Cancel"
		Me.Button_Cancel.Size = New System.Drawing.Size(75, 23)
		Me.Button_Cancel.TabIndex = 3
		Me.Button_Cancel.Text = "Cancel"
		Me.Button_Cancel.UseVisualStyleBackColor = True
		' 
		' GroupBox_Views
		' 
		Me.GroupBox_Views.Controls.Add(Me.CheckedListBox_Views)
		Me.GroupBox_Views.Location = New System.Drawing.Point(12, 12)
		Me.GroupBox_Views.Name = "GroupBox_Views"
		Me.GroupBox_Views.Size = New System.Drawing.Size(205, 270)
		Me.GroupBox_Views.TabIndex = 0
		Me.GroupBox_Views.TabStop = False
		Me.GroupBox_Views.Text = "Views"
		' 
		' CheckedListBox_Views
		' 
		Me.CheckedListBox_Views.CheckOnClick = True
		Me.CheckedListBox_Views.Location = New System.Drawing.Point(6, 19)
		Me.CheckedListBox_Views.Name = "CheckedListBox_Views"
		Me.CheckedListBox_Views.Size = New System.Drawing.Size(193, 244)
		Me.CheckedListBox_Views.TabIndex = 0
		' 
		' GroupBox_Sheets
		' 
		Me.GroupBox_Sheets.Controls.Add(Me.CheckedListBox_Sheets)
		Me.GroupBox_Sheets.Location = New System.Drawing.Point(230, 12)
		Me.GroupBox_Sheets.Name = "GroupBox_Sheets"
		Me.GroupBox_Sheets.Size = New System.Drawing.Size(205, 270)
		Me.GroupBox_Sheets.TabIndex = 1
		Me.GroupBox_Sheets.TabStop = False
		Me.GroupBox_Sheets.Text = "Sheets"
		' 
		' CheckedListBox_Sheets
		' 
		Me.CheckedListBox_Sheets.CheckOnClick = True
		Me.CheckedListBox_Sheets.Location = New System.Drawing.Point(6, 19)
		Me.CheckedListBox_Sheets.Name = "CheckedListBox_Sheets"
		Me.CheckedListBox_Sheets.Size = New System.Drawing.Size(193, 244)
		Me.CheckedListBox_Sheets.TabIndex = 0
		' 
		' DWG_ExportSelection_FORM
		' 
		Me.AcceptButton = Me.Button_OK
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.CancelButton = Me.Button_Cancel
		Me.ClientSize = New System.Drawing.Size(447, 330)
		Me.Controls.Add(Me.GroupBox_Sheets)
		Me.Controls.Add(Me.GroupBox_Views)
		Me.Controls.Add(Me.Button_Cancel)
		Me.Controls.Add(Me.Button_OK)
		Me.Font = New System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (CByte(238)))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DWG_ExportSelection_FORM"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "welneVia - DWG export selection"
		Me.GroupBox_Views.ResumeLayout(False)
		Me.GroupBox_Sheets.ResumeLayout(False)
		Me.ResumeLayout(False)
	End Sub
	Private Button_OK As System.Windows.Forms.Button
	Private Button_Cancel As System.Windows.Forms.Button
	Private GroupBox_Views As System.Windows.Forms.GroupBox
	Private GroupBox_Sheets As System.Windows.Forms.GroupBox
	Private CheckedListBox_Views As System.Windows.Forms.CheckedListBox
	Private CheckedListBox_Sheets As System.Windows.Forms.CheckedListBox
End Class
End Namespace
