Namespace welneVia

	Partial Class Tool_About_FORM
		Inherits System.Windows.Forms.Form

		Private components As System.ComponentModel.IContainer
		Private Label_Build As System.Windows.Forms.Label
		Private label4 As System.Windows.Forms.Label
		Private groupBox1 As System.Windows.Forms.GroupBox
		Private label1 As System.Windows.Forms.Label
		Private TextBox_UserName As System.Windows.Forms.TextBox
		Private TextBox_UserKey As System.Windows.Forms.TextBox
		Private Label_LinkTop As System.Windows.Forms.Label
		Private Label_Link As System.Windows.Forms.Label
		Private button_OK As System.Windows.Forms.Button
		Private label2 As System.Windows.Forms.Label

		Protected Overrides Sub Dispose(ByVal disposing As Boolean)
			If disposing AndAlso (components IsNot Nothing) Then
				components.Dispose()
			End If
			MyBase.Dispose(disposing)
		End Sub

		Private Sub InitializeComponent()
			Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(Tool_About_FORM))
			Me.Label_LinkTop = New System.Windows.Forms.Label
			Me.label2 = New System.Windows.Forms.Label
			Me.button_OK = New System.Windows.Forms.Button
			Me.Label_Build = New System.Windows.Forms.Label
			Me.Label_Link = New System.Windows.Forms.Label
			Me.TextBox_UserName = New System.Windows.Forms.TextBox
			Me.TextBox_UserKey = New System.Windows.Forms.TextBox
			Me.label1 = New System.Windows.Forms.Label
			Me.groupBox1 = New System.Windows.Forms.GroupBox
			Me.label4 = New System.Windows.Forms.Label
			Me.groupBox1.SuspendLayout()
			Me.SuspendLayout()
			'
			'Label_LinkTop
			'
			Me.Label_LinkTop.BackColor = System.Drawing.SystemColors.ControlText
			Me.Label_LinkTop.Cursor = System.Windows.Forms.Cursors.Hand
			resources.ApplyResources(Me.Label_LinkTop, "Label_LinkTop")
			Me.Label_LinkTop.ForeColor = System.Drawing.Color.Yellow
			Me.Label_LinkTop.Name = "Label_LinkTop"
			AddHandler Me.Label_LinkTop.Click, AddressOf Me.Label_LinkClick
			'
			'label2
			'
			resources.ApplyResources(Me.label2, "label2")
			Me.label2.Name = "label2"
			'
			'button_OK
			'
			resources.ApplyResources(Me.button_OK, "button_OK")
			Me.button_OK.Name = "button_OK"
			Me.button_OK.UseVisualStyleBackColor = True
			AddHandler Me.button_OK.Click, AddressOf Me.Button_OKClick
			'
			'Label_Build
			'
			resources.ApplyResources(Me.Label_Build, "Label_Build")
			Me.Label_Build.Name = "Label_Build"
			'
			'Label_Link
			'
			Me.Label_Link.Cursor = System.Windows.Forms.Cursors.Hand
			resources.ApplyResources(Me.Label_Link, "Label_Link")
			Me.Label_Link.ForeColor = System.Drawing.Color.Blue
			Me.Label_Link.Name = "Label_Link"
			AddHandler Me.Label_Link.Click, AddressOf Me.Label_LinkClick
			AddHandler Me.Label_Link.MouseLeave, AddressOf Me.Label_LinkMouseLeave
			AddHandler Me.Label_Link.MouseHover, AddressOf Me.Label_LinkMouseHover
			'
			'TextBox_UserName
			'
			resources.ApplyResources(Me.TextBox_UserName, "TextBox_UserName")
			Me.TextBox_UserName.Name = "TextBox_UserName"
			Me.TextBox_UserName.ReadOnly = True
			'
			'TextBox_UserKey
			'
			resources.ApplyResources(Me.TextBox_UserKey, "TextBox_UserKey")
			Me.TextBox_UserKey.Name = "TextBox_UserKey"
			Me.TextBox_UserKey.ReadOnly = True
			'
			'label1
			'
			resources.ApplyResources(Me.label1, "label1")
			Me.label1.Name = "label1"
			'
			'groupBox1
			'
			Me.groupBox1.Controls.Add(Me.label4)
			Me.groupBox1.Controls.Add(Me.TextBox_UserName)
			Me.groupBox1.Controls.Add(Me.label1)
			Me.groupBox1.Controls.Add(Me.TextBox_UserKey)
			resources.ApplyResources(Me.groupBox1, "groupBox1")
			Me.groupBox1.Name = "groupBox1"
			Me.groupBox1.TabStop = False
			'
			'label4
			'
			resources.ApplyResources(Me.label4, "label4")
			Me.label4.Name = "label4"
			'
			'Tool_About_FORM
			'
			resources.ApplyResources(Me, "$this")
			Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
			Me.Controls.Add(Me.groupBox1)
			Me.Controls.Add(Me.Label_Link)
			Me.Controls.Add(Me.Label_Build)
			Me.Controls.Add(Me.button_OK)
			Me.Controls.Add(Me.Label_LinkTop)
			Me.Controls.Add(Me.label2)
			Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
			Me.MaximizeBox = False
			Me.MinimizeBox = False
			Me.Name = "Tool_About_FORM"
			AddHandler Me.Load, AddressOf Me.Tool_About_FORMLoad
			Me.groupBox1.ResumeLayout(False)
			Me.groupBox1.PerformLayout()
			Me.ResumeLayout(False)

		End Sub

	End Class

End Namespace
