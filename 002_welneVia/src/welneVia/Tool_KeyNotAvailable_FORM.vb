' A Windows Forms dialog that sets the UI culture before building its controls, then offers two
' clickable labels. One label opens a prepared key-request mail in the default mail handler, and
' the other opens a web address read from resources. Hover and leave handlers switch each label
' between bold and regular text as link feedback.
Imports System
Imports System.Windows.Forms
Imports Microsoft.VisualBasic

Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

Namespace welneVia
Public Class Tool_KeyNotAvailable_FORM
    Private CancelClicked As Boolean = False

    ''' <summary>
    ''' The culture must be set before InitializeComponent, so that localized form resources load in
    ''' the chosen language rather than the system language.
    ''' </summary>
    Public Sub New()
        'force a language - disable auto detection
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(lang_NAME)
        InitializeComponent()

    End Sub

    'EMAIL
    Sub Label_EmailMouseHover(ByVal sender As Object, ByVal e As EventArgs)
        ' A new font built from the form's font is used here, so the leave handler restores the
        ' exact original face in regular style.
        Label_Email.Font = New System.Drawing.Font(Me.Font, FontStyle.Bold)
    End Sub
    Sub Label_EmailMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        Label_Email.Font = New System.Drawing.Font(Me.Font, FontStyle.Regular)
    End Sub
    Sub Label_EmailClick(ByVal sender As Object, ByVal e As EventArgs)
        Process.Start("mailto:key@addin-vendor.example?subject=addin-vendor.example - Key request")
    End Sub


    'WEBSITE
    Sub Label_LinkMouseHover(ByVal sender As Object, ByVal e As EventArgs)
        Label_Link.Font = New System.Drawing.Font(Me.Font, FontStyle.Bold)
    End Sub
    Sub Label_LinkMouseLeave(ByVal sender As Object, ByVal e As EventArgs)
        Label_Link.Font = New System.Drawing.Font(Me.Font, FontStyle.Regular)
    End Sub
    Sub Label_LinkClick(ByVal sender As Object, ByVal e As EventArgs)
        'get url
        Dim theUrl As String = myFUNCTION_GetResource("2005_www.welneVia.com")

        ' Process.Start hands the URL to the shell, which opens it with the registered default
        ' browser.
        Process.Start(theUrl)

    End Sub

    Sub Tool_KeyNotAvailable_FORMFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs)

    End Sub

End Class
End Namespace
