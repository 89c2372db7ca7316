Namespace welneVia

Partial Class CountElements_FORM
	Inherits System.Windows.Forms.Form

	Private components As System.ComponentModel.IContainer
	Private columnHeader0 As System.Windows.Forms.ColumnHeader
	Private label5 As System.Windows.Forms.Label
	Private GroupBox_3 As System.Windows.Forms.GroupBox
	Private GroupBox_2 As System.Windows.Forms.GroupBox
	Private GroupBox_1 As System.Windows.Forms.GroupBox
	Private Label_Selection As System.Windows.Forms.Label
	Private TextBox_Room As System.Windows.Forms.TextBox
	Private Label_Unit4 As System.Windows.Forms.Label
	Private label4 As System.Windows.Forms.Label
	Private Label_Unit2 As System.Windows.Forms.Label
	Private Label_Unit3 As System.Windows.Forms.Label
	Private Label_Unit1 As System.Windows.Forms.Label
	Private TextBox_ElementSum As System.Windows.Forms.TextBox
	Private ListView_Element As System.Windows.Forms.ListView
	Private TextBox_Roof As System.Windows.Forms.TextBox
	Private TextBox_Floor As System.Windows.Forms.TextBox
	Private TextBox_Wall As System.Windows.Forms.TextBox
	Private label1 As System.Windows.Forms.Label
	Private label2 As System.Windows.Forms.Label
	Private label3 As System.Windows.Forms.Label
	Private columnHeader2 As System.Windows.Forms.ColumnHeader
	Private columnHeader1 As System.Windows.Forms.ColumnHeader
	Private button_OK As System.Windows.Forms.Button

	' Die Ressourcen bereinigen, die verwendet werden.
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If (disposing) Then
			If Not (components Is Nothing) Then
				components.Dispose()
			End If
		End If
		MyBase.Dispose(disposing)
	End Sub

	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(CountElements_FORM))
		Me.GroupBox_3 = New System.Windows.Forms.GroupBox
		Me.label5 = New System.Windows.Forms.Label
		Me.TextBox_ElementSum = New System.Windows.Forms.TextBox
		Me.ListView_Element = New System.Windows.Forms.ListView
		Me.columnHeader0 = New System.Windows.Forms.ColumnHeader
		Me.columnHeader1 = New System.Windows.Forms.ColumnHeader
		Me.columnHeader2 = New System.Windows.Forms.ColumnHeader
		Me.button_OK = New System.Windows.Forms.Button
		Me.GroupBox_2 = New System.Windows.Forms.GroupBox
		Me.Label_Unit2 = New System.Windows.Forms.Label
		Me.label2 = New System.Windows.Forms.Label
		Me.TextBox_Room = New System.Windows.Forms.TextBox
		Me.Label_Unit4 = New System.Windows.Forms.Label
		Me.Label_Unit3 = New System.Windows.Forms.Label
		Me.Label_Unit1 = New System.Windows.Forms.Label
		Me.TextBox_Roof = New System.Windows.Forms.TextBox
		Me.label4 = New System.Windows.Forms.Label
		Me.label3 = New System.Windows.Forms.Label
		Me.label1 = New System.Windows.Forms.Label
		Me.TextBox_Floor = New System.Windows.Forms.TextBox
		Me.TextBox_Wall = New System.Windows.Forms.TextBox
		Me.GroupBox_1 = New System.Windows.Forms.GroupBox
		Me.Label_Selection = New System.Windows.Forms.Label
		Me.GroupBox_3.SuspendLayout
		Me.GroupBox_2.SuspendLayout
		Me.GroupBox_1.SuspendLayout
		Me.SuspendLayout
		'
		'GroupBox_3
		'
		Me.GroupBox_3.Controls.Add(Me.label5)
		Me.GroupBox_3.Controls.Add(Me.TextBox_ElementSum)
		Me.GroupBox_3.Controls.Add(Me.ListView_Element)
		resources.ApplyResources(Me.GroupBox_3, "GroupBox_3")
		Me.GroupBox_3.Name = "GroupBox_3"
		Me.GroupBox_3.TabStop = false
		'
		'label5
		'
		resources.ApplyResources(Me.label5, "label5")
		Me.label5.Name = "label5"
		'
		'TextBox_ElementSum
		'
		resources.ApplyResources(Me.TextBox_ElementSum, "TextBox_ElementSum")
		Me.TextBox_ElementSum.Name = "TextBox_ElementSum"
		'
		'ListView_Element
		'
		Me.ListView_Element.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeader0, Me.columnHeader1, Me.columnHeader2})
		Me.ListView_Element.GridLines = true
		resources.ApplyResources(Me.ListView_Element, "ListView_Element")
		Me.ListView_Element.Name = "ListView_Element"
		Me.ListView_Element.UseCompatibleStateImageBehavior = false
		Me.ListView_Element.View = System.Windows.Forms.View.Details
		AddHandler Me.ListView_Element.ColumnClick, AddressOf Me.ListView_ElementColumnClick
		'
		'columnHeader0
		'
		resources.ApplyResources(Me.columnHeader0, "columnHeader0")
		'
		'columnHeader1
		'
		resources.ApplyResources(Me.columnHeader1, "columnHeader1")
		'
		'columnHeader2
		'
		resources.ApplyResources(Me.columnHeader2, "columnHeader2")
		'
		'button_OK
		'
		resources.ApplyResources(Me.button_OK, "button_OK")
		Me.button_OK.Name = "button_OK"
		Me.button_OK.UseVisualStyleBackColor = true
		AddHandler Me.button_OK.Click, AddressOf Me.Button_OKClick
		'
		'GroupBox_2
		'
		Me.GroupBox_2.Controls.Add(Me.Label_Unit2)
		Me.GroupBox_2.Controls.Add(Me.label2)
		Me.GroupBox_2.Controls.Add(Me.TextBox_Room)
		Me.GroupBox_2.Controls.Add(Me.Label_Unit4)
		Me.GroupBox_2.Controls.Add(Me.Label_Unit3)
		Me.GroupBox_2.Controls.Add(Me.Label_Unit1)
		Me.GroupBox_2.Controls.Add(Me.TextBox_Roof)
		Me.GroupBox_2.Controls.Add(Me.label4)
		Me.GroupBox_2.Controls.Add(Me.label3)
		Me.GroupBox_2.Controls.Add(Me.label1)
		Me.GroupBox_2.Controls.Add(Me.TextBox_Floor)
		Me.GroupBox_2.Controls.Add(Me.TextBox_Wall)
		resources.ApplyResources(Me.GroupBox_2, "GroupBox_2")
		Me.GroupBox_2.Name = "GroupBox_2"
		Me.GroupBox_2.TabStop = false
		'
		'Label_Unit2
		'
		resources.ApplyResources(Me.Label_Unit2, "Label_Unit2")
		Me.Label_Unit2.Name = "Label_Unit2"
		'
		'label2
		'
		resources.ApplyResources(Me.label2, "label2")
		Me.label2.Name = "label2"
		'
		'TextBox_Room
		'
		resources.ApplyResources(Me.TextBox_Room, "TextBox_Room")
		Me.TextBox_Room.Name = "TextBox_Room"
		'
		'Label_Unit4
		'
		resources.ApplyResources(Me.Label_Unit4, "Label_Unit4")
		Me.Label_Unit4.Name = "Label_Unit4"
		'
		'Label_Unit3
		'
		resources.ApplyResources(Me.Label_Unit3, "Label_Unit3")
		Me.Label_Unit3.Name = "Label_Unit3"
		'
		'Label_Unit1
		'
		resources.ApplyResources(Me.Label_Unit1, "Label_Unit1")
		Me.Label_Unit1.Name = "Label_Unit1"
		'
		'TextBox_Roof
		'
		resources.ApplyResources(Me.TextBox_Roof, "TextBox_Roof")
		Me.TextBox_Roof.Name = "TextBox_Roof"
		'
		'label4
		'
		resources.ApplyResources(Me.label4, "label4")
		Me.label4.Name = "label4"
		'
		'label3
		'
		resources.ApplyResources(Me.label3, "label3")
		Me.label3.Name = "label3"
		'
		'label1
		'
		resources.ApplyResources(Me.label1, "label1")
		Me.label1.Name = "label1"
		'
		'TextBox_Floor
		'
		resources.ApplyResources(Me.TextBox_Floor, "TextBox_Floor")
		Me.TextBox_Floor.Name = "TextBox_Floor"
		'
		'TextBox_Wall
		'
		resources.ApplyResources(Me.TextBox_Wall, "TextBox_Wall")
		Me.TextBox_Wall.Name = "TextBox_Wall"
		'
		'GroupBox_1
		'
		Me.GroupBox_1.Controls.Add(Me.Label_Selection)
		resources.ApplyResources(Me.GroupBox_1, "GroupBox_1")
		Me.GroupBox_1.Name = "GroupBox_1"
		Me.GroupBox_1.TabStop = false
		'
		'Label_Selection
		'
		resources.ApplyResources(Me.Label_Selection, "Label_Selection")
		Me.Label_Selection.Name = "Label_Selection"
		'
		'$this
		'
		resources.ApplyResources(Me, "$this")
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.Controls.Add(Me.GroupBox_1)
		Me.Controls.Add(Me.GroupBox_2)
		Me.Controls.Add(Me.button_OK)
		Me.Controls.Add(Me.GroupBox_3)
		Me.MinimizeBox = false
		Me.Name = "CountElements_FORM"
		AddHandler Me.Resize, AddressOf Me.CountElements_FORMResize
		Me.GroupBox_3.ResumeLayout(false)
		Me.GroupBox_3.PerformLayout
		Me.GroupBox_2.ResumeLayout(false)
		Me.GroupBox_2.PerformLayout
		Me.GroupBox_1.ResumeLayout(false)
		Me.ResumeLayout(false)
	End Sub

End Class

End Namespace
