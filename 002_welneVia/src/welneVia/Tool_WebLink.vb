' A Revit external command that opens the add-in's web page. Execute reads the address from
' resources and passes it to myFUNCTION_OpenDocument, which reports a launch failure as False.
' Execute turns that False into error 53, so the legacy error handler shows a message and the
' command returns Failed.
Imports System.Diagnostics
Imports Autodesk.Revit
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

Namespace welneVia
<Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.NoCommandData)>
Public Class Tool_WebLink
    Implements IExternalCommand

    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute

        ' On Error routes both raised and runtime errors to Err_Execute, and every path through
        ' that label ends in Result.Failed.
        On Error GoTo Err_Execute
        'get url
        Dim theUrl As String = myFUNCTION_GetResource("2005_www.welneVia.com")

        ' Err.Raise takes the URL as its description argument, so the message box shows which
        ' address could not be opened.
        If Not myFUNCTION_OpenDocument(theUrl) Then Err.Raise(53, , theUrl)
        Return Autodesk.Revit.UI.Result.Succeeded

Err_Execute:
        Select Case Err.Number
            Case 9999999
                MsgBox("xxx", MsgBoxStyle.Critical, Nothing)
            Case Else
                MsgBox("Unable to open Web page. Please try again." & vbCrLf & vbCrLf & _
                       "Error: " & Err.Number & " - " & Err.Description, MsgBoxStyle.OkOnly, Nothing)
        End Select
        Return Autodesk.Revit.UI.Result.Failed

    End Function

    'open document by string or link
    Public Function myFUNCTION_OpenDocument(ByVal DocName As String) As Boolean

        'start programm by name
        Try
            ' Any exception from launching, such as an unknown scheme or no associated program, is
            ' caught and turned into a False result.
            Process.Start(DocName)
            myFUNCTION_OpenDocument = True

        Catch
            myFUNCTION_OpenDocument = False

        End Try

    End Function


End Class
End Namespace
