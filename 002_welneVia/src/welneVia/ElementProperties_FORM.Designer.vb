Namespace welneVia
Partial Class ElementProperties_FORM
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ElementProperties_FORM))
        Me.TabControl_1 = New System.Windows.Forms.TabControl()
        Me.TAB_Element = New System.Windows.Forms.TabPage()
        Me.RichTextBox_1 = New System.Windows.Forms.RichTextBox()
        Me.TAB_Location = New System.Windows.Forms.TabPage()
        Me.RichTextBox_2 = New System.Windows.Forms.RichTextBox()
        Me.TAB_Geometry = New System.Windows.Forms.TabPage()
        Me.RichTextBox_3 = New System.Windows.Forms.RichTextBox()
        Me.TAB_InstanceParameters = New System.Windows.Forms.TabPage()
        Me.RichTextBox_4 = New System.Windows.Forms.RichTextBox()
        Me.TAB_TypeParameters = New System.Windows.Forms.TabPage()
        Me.RichTextBox_5 = New System.Windows.Forms.RichTextBox()
        Me.button_OK = New System.Windows.Forms.Button()
        Me.TabControl_1.SuspendLayout()
        Me.TAB_Element.SuspendLayout()
        Me.TAB_Location.SuspendLayout()
        Me.TAB_Geometry.SuspendLayout()
        Me.TAB_InstanceParameters.SuspendLayout()
        Me.TAB_TypeParameters.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl_1
        '
        Me.TabControl_1.Controls.Add(Me.TAB_Element)
        Me.TabControl_1.Controls.Add(Me.TAB_Location)
        Me.TabControl_1.Controls.Add(Me.TAB_Geometry)
        Me.TabControl_1.Controls.Add(Me.TAB_InstanceParameters)
        Me.TabControl_1.Controls.Add(Me.TAB_TypeParameters)
        resources.ApplyResources(Me.TabControl_1, "TabControl_1")
        Me.TabControl_1.Name = "TabControl_1"
        Me.TabControl_1.SelectedIndex = 0
        '
        'TAB_Element
        '
        Me.TAB_Element.Controls.Add(Me.RichTextBox_1)
        resources.ApplyResources(Me.TAB_Element, "TAB_Element")
        Me.TAB_Element.Name = "TAB_Element"
        Me.TAB_Element.UseVisualStyleBackColor = True
        '
        'RichTextBox_1
        '
        resources.ApplyResources(Me.RichTextBox_1, "RichTextBox_1")
        Me.RichTextBox_1.Name = "RichTextBox_1"
        Me.RichTextBox_1.ReadOnly = True
        '
        'TAB_Location
        '
        Me.TAB_Location.Controls.Add(Me.RichTextBox_2)
        resources.ApplyResources(Me.TAB_Location, "TAB_Location")
        Me.TAB_Location.Name = "TAB_Location"
        Me.TAB_Location.UseVisualStyleBackColor = True
        '
        'RichTextBox_2
        '
        resources.ApplyResources(Me.RichTextBox_2, "RichTextBox_2")
        Me.RichTextBox_2.Name = "RichTextBox_2"
        Me.RichTextBox_2.ReadOnly = True
        '
        'TAB_Geometry
        '
        Me.TAB_Geometry.Controls.Add(Me.RichTextBox_3)
        resources.ApplyResources(Me.TAB_Geometry, "TAB_Geometry")
        Me.TAB_Geometry.Name = "TAB_Geometry"
        Me.TAB_Geometry.UseVisualStyleBackColor = True
        '
        'RichTextBox_3
        '
        resources.ApplyResources(Me.RichTextBox_3, "RichTextBox_3")
        Me.RichTextBox_3.Name = "RichTextBox_3"
        Me.RichTextBox_3.ReadOnly = True
        '
        'TAB_InstanceParameters
        '
        Me.TAB_InstanceParameters.Controls.Add(Me.RichTextBox_4)
        resources.ApplyResources(Me.TAB_InstanceParameters, "TAB_InstanceParameters")
        Me.TAB_InstanceParameters.Name = "TAB_InstanceParameters"
        Me.TAB_InstanceParameters.UseVisualStyleBackColor = True
        '
        'RichTextBox_4
        '
        resources.ApplyResources(Me.RichTextBox_4, "RichTextBox_4")
        Me.RichTextBox_4.Name = "RichTextBox_4"
        Me.RichTextBox_4.ReadOnly = True
        '
        'TAB_TypeParameters
        '
        Me.TAB_TypeParameters.Controls.Add(Me.RichTextBox_5)
        resources.ApplyResources(Me.TAB_TypeParameters, "TAB_TypeParameters")
        Me.TAB_TypeParameters.Name = "TAB_TypeParameters"
        Me.TAB_TypeParameters.UseVisualStyleBackColor = True
        '
        'RichTextBox_5
        '
        resources.ApplyResources(Me.RichTextBox_5, "RichTextBox_5")
        Me.RichTextBox_5.Name = "RichTextBox_5"
        Me.RichTextBox_5.ReadOnly = True
        '
        'button_OK
        '
        resources.ApplyResources(Me.button_OK, "button_OK")
        Me.button_OK.Name = "button_OK"
        Me.button_OK.UseVisualStyleBackColor = True
        AddHandler Me.button_OK.Click, New System.EventHandler(AddressOf Me.Button_OKClick)
        '
        'ElementProperties_FORM
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.button_OK)
        Me.Controls.Add(Me.TabControl_1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "ElementProperties_FORM"
        Me.TabControl_1.ResumeLayout(False)
        Me.TAB_Element.ResumeLayout(False)
        Me.TAB_Location.ResumeLayout(False)
        Me.TAB_Geometry.ResumeLayout(False)
        Me.TAB_InstanceParameters.ResumeLayout(False)
        Me.TAB_TypeParameters.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Private TAB_Element As System.Windows.Forms.TabPage
    Private TAB_Location As System.Windows.Forms.TabPage
    Private TAB_Geometry As System.Windows.Forms.TabPage
    Private TAB_InstanceParameters As System.Windows.Forms.TabPage
    Private TAB_TypeParameters As System.Windows.Forms.TabPage
    Private RichTextBox_5 As System.Windows.Forms.RichTextBox
    Private RichTextBox_4 As System.Windows.Forms.RichTextBox
    Private RichTextBox_3 As System.Windows.Forms.RichTextBox
    Private RichTextBox_2 As System.Windows.Forms.RichTextBox
    Private RichTextBox_1 As System.Windows.Forms.RichTextBox
    Private TabControl_1 As System.Windows.Forms.TabControl
    Private button_OK As System.Windows.Forms.Button
End Class
End Namespace
