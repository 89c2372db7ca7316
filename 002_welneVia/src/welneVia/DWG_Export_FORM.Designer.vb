Imports System.Windows.Forms
Imports System.Drawing
Namespace welneVia
Partial Class DWG_Export_FORM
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
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(DWG_Export_FORM))
		Me.Button_OK = New System.Windows.Forms.Button
		Me.Button_Cancel = New System.Windows.Forms.Button
		Me.GroupBox_Selection = New System.Windows.Forms.GroupBox
		Me.RadioButton_5 = New System.Windows.Forms.RadioButton
		Me.RadioButton_4 = New System.Windows.Forms.RadioButton
		Me.Button_Select = New System.Windows.Forms.Button
		Me.RadioButton_3 = New System.Windows.Forms.RadioButton
		Me.RadioButton_2 = New System.Windows.Forms.RadioButton
		Me.RadioButton_1 = New System.Windows.Forms.RadioButton
		Me.label1 = New System.Windows.Forms.Label
		Me.FolderBrowserDialog = New System.Windows.Forms.FolderBrowserDialog
		Me.GroupBox_Printer = New System.Windows.Forms.GroupBox
		Me.ComboBox_Printer = New System.Windows.Forms.ComboBox
		Me.CheckBox_Printer = New System.Windows.Forms.CheckBox
		Me.groupBox1 = New System.Windows.Forms.GroupBox
		Me.Button_Folder = New System.Windows.Forms.Button
		Me.TextBox_Folder = New System.Windows.Forms.TextBox
		Me.GroupBox_Selection.SuspendLayout()
		Me.GroupBox_Printer.SuspendLayout()
		Me.groupBox1.SuspendLayout()
		Me.SuspendLayout()
		' 
		' Button_OK
		' 
		Me.Button_OK.DialogResult = System.Windows.Forms.DialogResult.OK
		Me.Button_OK.Location = New System.Drawing.Point(140, 294)
		Me.Button_OK.Name = "Button_OK"
		Me.Button_OK.Size = New System.Drawing.Size(75, 23)
		Me.Button_OK.TabIndex = 10
		Me.Button_OK.Text = "OK"
		Me.Button_OK.UseVisualStyleBackColor = True
		' 
		' Button_Cancel
		' 
		Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
		Me.Button_Cancel.Location = New System.Drawing.Point(239, 294)
		Me.Button_Cancel.Name = "Button_Cancel"
		Me.Button_Cancel.Size = New System.Drawing.Size(75, 23)
		Me.Button_Cancel.TabIndex = 11
		Me.Button_Cancel.Text = "Cancel"
		Me.Button_Cancel.UseVisualStyleBackColor = True
		' 
		' GroupBox_Selection
		' 
		Me.GroupBox_Selection.Controls.Add(Me.RadioButton_5)
		Me.GroupBox_Selection.Controls.Add(Me.RadioButton_4)
		Me.GroupBox_Selection.Controls.Add(Me.Button_Select)
		Me.GroupBox_Selection.Controls.Add(Me.RadioButton_3)
		Me.GroupBox_Selection.Controls.Add(Me.RadioButton_2)
		Me.GroupBox_Selection.Controls.Add(Me.RadioButton_1)
		Me.GroupBox_Selection.Location = New System.Drawing.Point(12, 12)
		Me.GroupBox_Selection.Name = "GroupBox_Selection"
		Me.GroupBox_Selection.Size = New System.Drawing.Size(210, 130)
		Me.GroupBox_Selection.TabIndex = 0
		Me.GroupBox_Selection.TabStop = False
		Me.GroupBox_Selection.Text = "Selection"
		' 
		' RadioButton_5
		' 
		Me.RadioButton_5.Location = New System.Drawing.Point(6, 99)
		Me.RadioButton_5.Name = "RadioButton_5"
		Me.RadioButton_5.Size = New System.Drawing.Size(165, 24)
		Me.RadioButton_5.TabIndex = 4
		Me.RadioButton_5.TabStop = True
		Me.RadioButton_5.Text = "Selected views/sheets"
		Me.RadioButton_5.UseVisualStyleBackColor = True
		AddHandler Me.RadioButton_5.CheckedChanged, AddressOf Me.RadioButton_5CheckedChanged
		' 
		' RadioButton_4
		' 
		Me.RadioButton_4.Location = New System.Drawing.Point(6, 79)
		Me.RadioButton_4.Name = "RadioButton_4"
		Me.RadioButton_4.Size = New System.Drawing.Size(165, 24)
		Me.RadioButton_4.TabIndex = 3
		Me.RadioButton_4.TabStop = True
		Me.RadioButton_4.Text = "All sheets"
		Me.RadioButton_4.UseVisualStyleBackColor = True
		' 
		' Button_Select
		' 
		Me.Button_Select.Location = New System.Drawing.Point(173, 100)
		Me.Button_Select.Name = "Button_Select"
		Me.Button_Select.Size = New System.Drawing.Size(25, 23)
		Me.Button_Select.TabIndex = 5
		Me.Button_Select.Text = "..."
		Me.Button_Select.UseVisualStyleBackColor = True
		AddHandler Me.Button_Select.Click, AddressOf Me.Button_SelectClick
		' 
		' RadioButton_3
		' 
		Me.RadioButton_3.Location = New System.Drawing.Point(6, 59)
		Me.RadioButton_3.Name = "RadioButton_3"
		Me.RadioButton_3.Size = New System.Drawing.Size(192, 24)
		Me.RadioButton_3.TabIndex = 2
		Me.RadioButton_3.TabStop = True
		Me.RadioButton_3.Text = "All views"
		Me.RadioButton_3.UseVisualStyleBackColor = True
		' 
		' RadioButton_2
		' 
		Me.RadioButton_2.Location = New System.Drawing.Point(6, 39)
		Me.RadioButton_2.Name = "RadioButton_2"
		Me.RadioButton_2.Size = New System.Drawing.Size(192, 24)
		Me.RadioButton_2.TabIndex = 1
		Me.RadioButton_2.TabStop = True
		Me.RadioButton_2.Text = "All views and sheets"
		Me.RadioButton_2.UseVisualStyleBackColor = True
		' 
		' RadioButton_1
		' 
		Me.RadioButton_1.Location = New System.Drawing.Point(6, 19)
		Me.RadioButton_1.Name = "RadioButton_1"
		Me.RadioButton_1.Size = New System.Drawing.Size(192, 24)
		Me.RadioButton_1.TabIndex = 0
		Me.RadioButton_1.TabStop = True
		Me.RadioButton_1.Text = "Current view/sheet"
		Me.RadioButton_1.UseVisualStyleBackColor = True
		' 
		' label1
		' 
		Me.label1.Location = New System.Drawing.Point(12, 272)
		Me.label1.Name = "label1"
		Me.label1.Size = New System.Drawing.Size(423, 14)
		Me.label1.TabIndex = 5
		Me.label1.Text = "For additional settings please see the settings XML file."
		' 
		' GroupBox_Printer
		' 
		Me.GroupBox_Printer.Controls.Add(Me.ComboBox_Printer)
		Me.GroupBox_Printer.Controls.Add(Me.CheckBox_Printer)
		Me.GroupBox_Printer.Location = New System.Drawing.Point(12, 212)
		Me.GroupBox_Printer.Name = "GroupBox_Printer"
		Me.GroupBox_Printer.Size = New System.Drawing.Size(423, 52)
		Me.GroupBox_Printer.TabIndex = 2
		Me.GroupBox_Printer.TabStop = False
		Me.GroupBox_Printer.Text = "Print to file"
		' 
		' ComboBox_Printer
		' 
		Me.ComboBox_Printer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
		Me.ComboBox_Printer.Location = New System.Drawing.Point(102, 21)
		Me.ComboBox_Printer.Name = "ComboBox_Printer"
		Me.ComboBox_Printer.Size = New System.Drawing.Size(315, 21)
		Me.ComboBox_Printer.TabIndex = 9
		' 
		' CheckBox_Printer
		' 
		Me.CheckBox_Printer.Checked = True
		Me.CheckBox_Printer.CheckState = System.Windows.Forms.CheckState.Checked
		Me.CheckBox_Printer.Location = New System.Drawing.Point(6, 19)
		Me.CheckBox_Printer.Name = "CheckBox_Printer"
		Me.CheckBox_Printer.Size = New System.Drawing.Size(90, 24)
		Me.CheckBox_Printer.TabIndex = 8
		Me.CheckBox_Printer.Text = "Create PLT"
		Me.CheckBox_Printer.UseVisualStyleBackColor = True
		AddHandler Me.CheckBox_Printer.CheckedChanged, AddressOf Me.CheckBox_PrinterCheckedChanged
		' 
		' groupBox1
		' 
		Me.groupBox1.Controls.Add(Me.Button_Folder)
		Me.groupBox1.Controls.Add(Me.TextBox_Folder)
		Me.groupBox1.Location = New System.Drawing.Point(12, 148)
		Me.groupBox1.Name = "groupBox1"
		Me.groupBox1.Size = New System.Drawing.Size(423, 58)
		Me.groupBox1.TabIndex = 1
		Me.groupBox1.TabStop = False
		Me.groupBox1.Text = "Export folder"
		' 
		' Button_Folder
		' 
		Me.Button_Folder.Location = New System.Drawing.Point(392, 20)
		Me.Button_Folder.Name = "Button_Folder"
		Me.Button_Folder.Size = New System.Drawing.Size(25, 23)
		Me.Button_Folder.TabIndex = 7
		Me.Button_Folder.Text = "..."
		Me.Button_Folder.UseVisualStyleBackColor = True
		AddHandler Me.Button_Folder.Click, AddressOf Me.Button_FolderClick
		' 
		' TextBox_Folder
		' 
		Me.TextBox_Folder.Location = New System.Drawing.Point(6, 22)
		Me.TextBox_Folder.Name = "TextBox_Folder"
		Me.TextBox_Folder.ReadOnly = True
		Me.TextBox_Folder.Size = New System.Drawing.Size(380, 20)
		Me.TextBox_Folder.TabIndex = 6
		' 
		' DWG_Export_FORM
		' 
		Me.AutoScaleDimensions = New System.Drawing.SizeF(6F, 13F)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.ClientSize = New System.Drawing.Size(447, 330)
		Me.Controls.Add(Me.groupBox1)
		Me.Controls.Add(Me.GroupBox_Printer)
		Me.Controls.Add(Me.label1)
		Me.Controls.Add(Me.GroupBox_Selection)
		Me.Controls.Add(Me.Button_Cancel)
		Me.Controls.Add(Me.Button_OK)
		Me.Font = New System.Drawing.Font("Tahoma", 8F, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, (CByte(238)))
		Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
		Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
		Me.MaximizeBox = False
		Me.MinimizeBox = False
		Me.Name = "DWG_Export_FORM"
		Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
		Me.Text = "welneVia - DWG export"
		Me.GroupBox_Selection.ResumeLayout(False)
		Me.GroupBox_Printer.ResumeLayout(False)
		Me.groupBox1.ResumeLayout(False)
		Me.groupBox1.PerformLayout()
		Me.ResumeLayout(False)
	End Sub
	Private groupBox1 As System.Windows.Forms.GroupBox
	Private GroupBox_Printer As System.Windows.Forms.GroupBox
	Public CheckBox_Printer As System.Windows.Forms.CheckBox
	Public ComboBox_Printer As System.Windows.Forms.ComboBox
	Private FolderBrowserDialog As System.Windows.Forms.FolderBrowserDialog
	Private Button_Folder As System.Windows.Forms.Button
	Public TextBox_Folder As System.Windows.Forms.TextBox
	Public RadioButton_4 As System.Windows.Forms.RadioButton
	Public RadioButton_3 As System.Windows.Forms.RadioButton
	Public RadioButton_2 As System.Windows.Forms.RadioButton
	Public RadioButton_1 As System.Windows.Forms.RadioButton
	Public RadioButton_5 As System.Windows.Forms.RadioButton
	Private Button_Select As System.Windows.Forms.Button
	Private label1 As System.Windows.Forms.Label
	Private GroupBox_Selection As System.Windows.Forms.GroupBox
	Private Button_Cancel As System.Windows.Forms.Button
	Private Button_OK As System.Windows.Forms.Button
End Class
End Namespace
