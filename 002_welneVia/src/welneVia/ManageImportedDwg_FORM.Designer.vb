Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

Imports System.Text

Namespace welneVia
Partial Class ManageImportedDwg_FORM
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
	
	''' <summary>
	''' This method is required for Windows Forms designer support.
	''' Do not change the method contents inside the source code editor. The Forms designer might
	''' not be able to load this method if it was changed manually.
	''' </summary>
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManageImportedDwg_FORM))
		Me.ListView_Dwg = New System.Windows.Forms.ListView()
		Me.columnHeader1 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
		Me.columnHeader2 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
		Me.columnHeader3 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
		Me.columnHeader4 = CType(New System.Windows.Forms.ColumnHeader(),System.Windows.Forms.ColumnHeader)
		Me.Button_Delete = New System.Windows.Forms.Button()
		Me.Button_Cancel = New System.Windows.Forms.Button()
		Me.SuspendLayout
		'ListView_Dwg
		Me.ListView_Dwg.AccessibleDescription = Nothing
		Me.ListView_Dwg.AccessibleName = Nothing
		Me.ListView_Dwg.Alignment = CType(resources.GetObject("ListView_Dwg.Alignment"),System.Windows.Forms.ListViewAlignment)
		Me.ListView_Dwg.Anchor = CType(resources.GetObject("ListView_Dwg.Anchor"),System.Windows.Forms.AnchorStyles)
		Me.ListView_Dwg.BackgroundImage = Nothing
		Me.ListView_Dwg.BackgroundImageLayout = CType(resources.GetObject("ListView_Dwg.BackgroundImageLayout"),System.Windows.Forms.ImageLayout)
		Me.ListView_Dwg.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeader1, Me.columnHeader2, Me.columnHeader3, Me.columnHeader4})
		Me.ListView_Dwg.Dock = CType(resources.GetObject("ListView_Dwg.Dock"),System.Windows.Forms.DockStyle)
		Me.ListView_Dwg.Font = Nothing
		Me.ListView_Dwg.GridLines = true
		Me.ListView_Dwg.ImeMode = CType(resources.GetObject("ListView_Dwg.ImeMode"),System.Windows.Forms.ImeMode)
		Me.ListView_Dwg.LabelWrap = CType(resources.GetObject("ListView_Dwg.LabelWrap"),Boolean)
		Me.ListView_Dwg.Location = CType(resources.GetObject("ListView_Dwg.Location"),System.Drawing.Point)
		Me.ListView_Dwg.Name = "ListView_Dwg"
		Me.ListView_Dwg.RightToLeft = CType(resources.GetObject("ListView_Dwg.RightToLeft"),System.Windows.Forms.RightToLeft)
		Me.ListView_Dwg.RightToLeftLayout = CType(resources.GetObject("ListView_Dwg.RightToLeftLayout"),Boolean)
		Me.ListView_Dwg.Size = CType(resources.GetObject("ListView_Dwg.Size"),System.Drawing.Size)
		Me.ListView_Dwg.TabIndex = CType(resources.GetObject("ListView_Dwg.TabIndex"),Integer)
		Me.ListView_Dwg.UseCompatibleStateImageBehavior = false
		Me.ListView_Dwg.View = System.Windows.Forms.View.Details
		AddHandler Me.ListView_Dwg.DoubleClick, AddressOf Me.ListView_DwgDoubleClick
		AddHandler Me.ListView_Dwg.ColumnClick, AddressOf Me.ListView_DwgColumnClick
		'columnHeader1
		Me.columnHeader1.Text = resources.GetString("columnHeader1.Text")
		Me.columnHeader1.TextAlign = CType(resources.GetObject("columnHeader1.TextAlign"),System.Windows.Forms.HorizontalAlignment)
		Me.columnHeader1.Width = CType(resources.GetObject("columnHeader1.Width"),Integer)
		'columnHeader2
		Me.columnHeader2.Text = resources.GetString("columnHeader2.Text")
		Me.columnHeader2.TextAlign = CType(resources.GetObject("columnHeader2.TextAlign"),System.Windows.Forms.HorizontalAlignment)
		Me.columnHeader2.Width = CType(resources.GetObject("columnHeader2.Width"),Integer)
		'columnHeader3
		Me.columnHeader3.Text = resources.GetString("columnHeader3.Text")
		Me.columnHeader3.TextAlign = CType(resources.GetObject("columnHeader3.TextAlign"),System.Windows.Forms.HorizontalAlignment)
		Me.columnHeader3.Width = CType(resources.GetObject("columnHeader3.Width"),Integer)
		'columnHeader4
		Me.columnHeader4.Text = resources.GetString("columnHeader4.Text")
		Me.columnHeader4.TextAlign = CType(resources.GetObject("columnHeader4.TextAlign"),System.Windows.Forms.HorizontalAlignment)
		Me.columnHeader4.Width = CType(resources.GetObject("columnHeader4.Width"),Integer)
		'Button_Delete
		Me.Button_Delete.AccessibleDescription = Nothing
		Me.Button_Delete.AccessibleName = Nothing
		Me.Button_Delete.Anchor = CType(resources.GetObject("Button_Delete.Anchor"),System.Windows.Forms.AnchorStyles)
		Me.Button_Delete.AutoSize = CType(resources.GetObject("Button_Delete.AutoSize"),Boolean)
		Me.Button_Delete.AutoSizeMode = CType(resources.GetObject("Button_Delete.AutoSizeMode"),System.Windows.Forms.AutoSizeMode)
		Me.Button_Delete.BackgroundImage = Nothing
		Me.Button_Delete.BackgroundImageLayout = CType(resources.GetObject("Button_Delete.BackgroundImageLayout"),System.Windows.Forms.ImageLayout)
		Me.Button_Delete.DialogResult = System.Windows.Forms.DialogResult.Yes
		Me.Button_Delete.Dock = CType(resources.GetObject("Button_Delete.Dock"),System.Windows.Forms.DockStyle)
		Me.Button_Delete.FlatStyle = CType(resources.GetObject("Button_Delete.FlatStyle"),System.Windows.Forms.FlatStyle)
		Me.Button_Delete.Font = Nothing
		Me.Button_Delete.ImageAlign = CType(resources.GetObject("Button_Delete.ImageAlign"),System.Drawing.ContentAlignment)
		Me.Button_Delete.ImageIndex = CType(resources.GetObject("Button_Delete.ImageIndex"),Integer)
		Me.Button_Delete.ImageKey = resources.GetString("Button_Delete.ImageKey")
		Me.Button_Delete.ImeMode = CType(resources.GetObject("Button_Delete.ImeMode"),System.Windows.Forms.ImeMode)
		Me.Button_Delete.Location = CType(resources.GetObject("Button_Delete.Location"),System.Drawing.Point)
		Me.Button_Delete.Name = "Button_Delete"
		Me.Button_Delete.RightToLeft = CType(resources.GetObject("Button_Delete.RightToLeft"),System.Windows.Forms.RightToLeft)
		Me.Button_Delete.Size = CType(resources.GetObject("Button_Delete.Size"),System.Drawing.Size)
		Me.Button_Delete.TabIndex = CType(resources.GetObject("Button_Delete.TabIndex"),Integer)
		Me.Button_Delete.Text = resources.GetString("Button_Delete.Text")
		Me.Button_Delete.TextAlign = CType(resources.GetObject("Button_Delete.TextAlign"),System.Drawing.ContentAlignment)
		Me.Button_Delete.TextImageRelation = CType(resources.GetObject("Button_Delete.TextImageRelation"),System.Windows.Forms.TextImageRelation)
		Me.Button_Delete.UseVisualStyleBackColor = true
		'Button_Cancel
		Me.Button_Cancel.AccessibleDescription = Nothing
		Me.Button_Cancel.AccessibleName = Nothing
		Me.Button_Cancel.Anchor = CType(resources.GetObject("Button_Cancel.Anchor"),System.Windows.Forms.AnchorStyles)
		Me.Button_Cancel.AutoSize = CType(resources.GetObject("Button_Cancel.AutoSize"),Boolean)
		Me.Button_Cancel.AutoSizeMode = CType(resources.GetObject("Button_Cancel.AutoSizeMode"),System.Windows.Forms.AutoSizeMode)
		Me.Button_Cancel.BackgroundImage = Nothing
		Me.Button_Cancel.BackgroundImageLayout = CType(resources.GetObject("Button_Cancel.BackgroundImageLayout"),System.Windows.Forms.ImageLayout)
		Me.Button_Cancel.Dock = CType(resources.GetObject("Button_Cancel.Dock"),System.Windows.Forms.DockStyle)
		Me.Button_Cancel.FlatStyle = CType(resources.GetObject("Button_Cancel.FlatStyle"),System.Windows.Forms.FlatStyle)
		Me.Button_Cancel.Font = Nothing
		Me.Button_Cancel.ImageAlign = CType(resources.GetObject("Button_Cancel.ImageAlign"),System.Drawing.ContentAlignment)
		Me.Button_Cancel.ImageIndex = CType(resources.GetObject("Button_Cancel.ImageIndex"),Integer)
		Me.Button_Cancel.ImageKey = resources.GetString("Button_Cancel.ImageKey")
		Me.Button_Cancel.ImeMode = CType(resources.GetObject("Button_Cancel.ImeMode"),System.Windows.Forms.ImeMode)
		Me.Button_Cancel.Location = CType(resources.GetObject("Button_Cancel.Location"),System.Drawing.Point)
		Me.Button_Cancel.Name = "Button_Cancel"
		Me.Button_Cancel.RightToLeft = CType(resources.GetObject("Button_Cancel.RightToLeft"),System.Windows.Forms.RightToLeft)
		Me.Button_Cancel.Size = CType(resources.GetObject("Button_Cancel.Size"),System.Drawing.Size)
		Me.Button_Cancel.TabIndex = CType(resources.GetObject("Button_Cancel.TabIndex"),Integer)
		Me.Button_Cancel.Text = resources.GetString("Button_Cancel.Text")
		Me.Button_Cancel.TextAlign = CType(resources.GetObject("Button_Cancel.TextAlign"),System.Drawing.ContentAlignment)
		Me.Button_Cancel.TextImageRelation = CType(resources.GetObject("Button_Cancel.TextImageRelation"),System.Windows.Forms.TextImageRelation)
		Me.Button_Cancel.UseVisualStyleBackColor = true
		AddHandler Me.Button_Cancel.Click, AddressOf Me.Button_CancelClick
		'ManageImportedDwg_FORM
		Me.AccessibleDescription = Nothing
		Me.AccessibleName = Nothing
		Me.AutoScaleDimensions = CType(resources.GetObject("$this.AutoScaleDimensions"),System.Drawing.SizeF)
		Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
		Me.AutoScroll = CType(resources.GetObject("$this.AutoScroll"),Boolean)
		Me.AutoSize = CType(resources.GetObject("$this.AutoSize"),Boolean)
		Me.AutoSizeMode = CType(resources.GetObject("$this.AutoSizeMode"),System.Windows.Forms.AutoSizeMode)
		Me.BackgroundImage = Nothing
		Me.BackgroundImageLayout = CType(resources.GetObject("$this.BackgroundImageLayout"),System.Windows.Forms.ImageLayout)
		Me.ClientSize = CType(resources.GetObject("$this.ClientSize"),System.Drawing.Size)
		Me.Controls.Add(Me.Button_Cancel)
		Me.Controls.Add(Me.Button_Delete)
		Me.Controls.Add(Me.ListView_Dwg)
		Me.Font = Nothing
		Me.Icon = CType(resources.GetObject("$this.Icon"),System.Drawing.Icon)
		Me.ImeMode = CType(resources.GetObject("$this.ImeMode"),System.Windows.Forms.ImeMode)
		Me.Location = CType(resources.GetObject("$this.Location"),System.Drawing.Point)
		Me.MaximumSize = CType(resources.GetObject("$this.MaximumSize"),System.Drawing.Size)
		Me.MinimizeBox = false
		Me.MinimumSize = CType(resources.GetObject("$this.MinimumSize"),System.Drawing.Size)
		Me.Name = "ManageImportedDwg_FORM"
		Me.RightToLeft = CType(resources.GetObject("$this.RightToLeft"),System.Windows.Forms.RightToLeft)
		Me.RightToLeftLayout = CType(resources.GetObject("$this.RightToLeftLayout"),Boolean)
		Me.StartPosition = CType(resources.GetObject("$this.StartPosition"),System.Windows.Forms.FormStartPosition)
		Me.Text = resources.GetString("$this.Text")
		AddHandler Me.Resize, AddressOf Me.ManageImportedDwg_FORMResize
		Me.ResumeLayout(false)
	End Sub
	Private columnHeader4 As System.Windows.Forms.ColumnHeader
	Private Button_Cancel As System.Windows.Forms.Button
	Private Button_Delete As System.Windows.Forms.Button
	Private columnHeader3 As System.Windows.Forms.ColumnHeader
	Private columnHeader2 As System.Windows.Forms.ColumnHeader
	Private columnHeader1 As System.Windows.Forms.ColumnHeader
	Public ListView_Dwg As System.Windows.Forms.ListView
End Class
End Namespace
