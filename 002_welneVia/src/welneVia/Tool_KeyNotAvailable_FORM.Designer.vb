Namespace welneVia
Partial Class Tool_KeyNotAvailable_FORM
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
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Tool_KeyNotAvailable_FORM))
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.Button_Cancel = New System.Windows.Forms.Button()
        Me.label1 = New System.Windows.Forms.Label()
        Me.Label_Link = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.Label_Email = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'Button_OK
        '
        Me.Button_OK.DialogResult = System.Windows.Forms.DialogResult.OK
        resources.ApplyResources(Me.Button_OK, "Button_OK")
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'Button_Cancel
        '
        Me.Button_Cancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        resources.ApplyResources(Me.Button_Cancel, "Button_Cancel")
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'label1
        '
        resources.ApplyResources(Me.label1, "label1")
        Me.label1.Name = "label1"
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
        'label2
        '
        resources.ApplyResources(Me.label2, "label2")
        Me.label2.Name = "label2"
        '
        'Label_Email
        '
        Me.Label_Email.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.Label_Email, "Label_Email")
        Me.Label_Email.ForeColor = System.Drawing.Color.Blue
        Me.Label_Email.Name = "Label_Email"
        AddHandler Me.Label_Email.Click, AddressOf Me.Label_EmailClick
        AddHandler Me.Label_Email.MouseLeave, AddressOf Me.Label_EmailMouseLeave
        AddHandler Me.Label_Email.MouseHover, AddressOf Me.Label_EmailMouseHover
        '
        'Tool_KeyNotAvailable_FORM
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.Label_Email)
        Me.Controls.Add(Me.label2)
        Me.Controls.Add(Me.Label_Link)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "Tool_KeyNotAvailable_FORM"
        AddHandler Me.FormClosing, AddressOf Me.Tool_KeyNotAvailable_FORMFormClosing
        Me.ResumeLayout(False)
    End Sub
    Private Button_OK As System.Windows.Forms.Button
    Private Button_Cancel As System.Windows.Forms.Button
    Private label1 As System.Windows.Forms.Label
    Private label2 As System.Windows.Forms.Label

    Private Label_Email As System.Windows.Forms.Label
    Private Label_Link As System.Windows.Forms.Label
End Class
End Namespace
