Namespace welneVia
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ManageImportedCAD_FORM
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ManageImportedCAD_FORM))
        Me.ListView_Dwg = New System.Windows.Forms.ListView()
        Me.columnHeader1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.columnHeader2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.columnHeader3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.columnHeader4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.columnHeader5 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Button_Delete = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListView_Dwg
        '
        Me.ListView_Dwg.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.columnHeader1, Me.columnHeader2, Me.columnHeader3, Me.columnHeader4, Me.columnHeader5})
        Me.ListView_Dwg.GridLines = True
        resources.ApplyResources(Me.ListView_Dwg, "ListView_Dwg")
        Me.ListView_Dwg.Name = "ListView_Dwg"
        Me.ListView_Dwg.UseCompatibleStateImageBehavior = False
        Me.ListView_Dwg.View = System.Windows.Forms.View.Details
        '
        'columnHeader1
        '
        resources.ApplyResources(Me.columnHeader1, "columnHeader1")
        '
        'columnHeader2
        '
        resources.ApplyResources(Me.columnHeader2, "columnHeader2")
        '
        'columnHeader3
        '
        resources.ApplyResources(Me.columnHeader3, "columnHeader3")
        '
        'columnHeader4
        '
        resources.ApplyResources(Me.columnHeader4, "columnHeader4")
        '
        'columnHeader5
        '
        resources.ApplyResources(Me.columnHeader5, "columnHeader5")
        '
        'Button_Delete
        '
        Me.Button_Delete.DialogResult = System.Windows.Forms.DialogResult.Yes
        resources.ApplyResources(Me.Button_Delete, "Button_Delete")
        Me.Button_Delete.Name = "Button_Delete"
        Me.Button_Delete.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        resources.ApplyResources(Me.Button_Cancel, "Button_Cancel")
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'ManageImportedCAD_FORM
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_Delete)
        Me.Controls.Add(Me.ListView_Dwg)
        Me.MinimizeBox = False
        Me.Name = "ManageImportedCAD_FORM"
        Me.ResumeLayout(False)

    End Sub
    Private columnHeader5 As System.Windows.Forms.ColumnHeader
    Private columnHeader4 As System.Windows.Forms.ColumnHeader
    Private WithEvents Button_Cancel As System.Windows.Forms.Button
    Private Button_Delete As System.Windows.Forms.Button
    Private columnHeader3 As System.Windows.Forms.ColumnHeader
    Private columnHeader2 As System.Windows.Forms.ColumnHeader
    Private columnHeader1 As System.Windows.Forms.ColumnHeader
    Public WithEvents ListView_Dwg As System.Windows.Forms.ListView
End Class
End Namespace
