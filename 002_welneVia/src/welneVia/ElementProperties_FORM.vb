Imports System.Windows.Forms ' muss hier kopiert werden, denn VB übernimmt sonst in der Vererbung das forms-label Twice

Imports Autodesk
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI

Namespace welneVia
Public Class ElementProperties_FORM

    Public Sub New()
        ' The UI culture must be set before InitializeComponent so that ApplyResources loads the
        ' texts and layout for lang_NAME. This changes the culture of the whole calling thread.
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang_NAME)
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Tabs are filled in order: element, location, geometry, instance parameters, type parameters.
    ''' </summary>
    Public Sub SetFormValue(ByVal str_1 As String, ByVal str_2 As String, ByVal str_3 As String, ByVal str_4 As String, ByVal str_5 As String)
        RichTextBox_1.Text = str_1
        RichTextBox_2.Text = str_2
        RichTextBox_3.Text = str_3
        RichTextBox_4.Text = str_4
        RichTextBox_5.Text = str_5

    End Sub

    Public Sub Button_OKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        Me.Close()
    End Sub

End Class
End Namespace
