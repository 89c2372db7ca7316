' Shows each element of the current Revit selection, one at a time, in a dialog with five text
' panes. The panes hold the element's identity, location, geometry, instance parameters and type
' parameters, each built by the ElementPropertiesX helpers. From the second element on, the user
' is asked whether to continue, and answering No ends the loop early. A CheckKey result below 99
' ends the command at once with success. Any error jumps to a handler that shows it, unless its
' number is 19771977, and then returns Failed.
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.DB.Analysis
Imports Autodesk.Revit.UI

Namespace welneVia

    <Transaction(TransactionMode.Automatic), Journaling(JournalingMode.UsingCommandData), Regeneration(RegenerationOption.Manual)>
    Public Class ElementProperties
        Implements IExternalCommand

        Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
            On Error GoTo _err_
            'revit application & document
            Dim rvtApp As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
            Dim rvtDoc As Document = commandData.Application.ActiveUIDocument.Document
            Dim uIdoc As UIDocument = commandData.Application.ActiveUIDocument

            'selected elements
            Dim selectedElemSet As ElementSet = uIdoc.Selection.Elements

            If CheckKey(rvtApp) < 99 Then Return Result.Succeeded

            Dim idxFrom As Integer = 0
            ' idxTo is the selection count and the denominator of the "n/total" header, while
            ' idxFrom counts up from 1 in the loop; for example, the third of five elements shows
            ' 3/5.
            Dim idxTo As Integer = selectedElemSet.Size

            If idxTo < 1 Then
                myFUNCTION_MsgBox("2001_NoElementsWereSelected", vbExclamation)
                Return Result.Failed
            End If

            For Each elem As Element In selectedElemSet

                idxFrom += 1
                ' There is no question before the first element, so a selection of one opens a
                ' single dialog with no prompt.
                If idxFrom > 1 Then
                    Dim continueAnswer As MsgBoxResult = myFUNCTION_MsgBox("2002_DoYouWantToContinue", vbYesNo)
                    If continueAnswer = vbNo Then Exit For
                End If

                Dim str_1 As String = "Selected element: " & idxFrom & "/" & idxTo & vbCr & vbCr
                str_1 &= "Id  : " & elem.Id.IntegerValue & vbCr
                str_1 &= "Type    : " & elem.GetType().ToString() & vbCr
                ' Some elements have no category, so the Category line is left out for them rather
                ' than reading Name from Nothing.
                If (Not (IsNothing(elem.Category))) Then
                    str_1 &= "Category: " & elem.Category.Name.ToString()
                End If

                Dim str_2 As String = ElementPropertiesX.ListLocation(elem)
                Dim str_3 As String = ElementPropertiesX.ListGeometry(rvtApp, elem) '//takes long
                Dim str_4 As String = ElementPropertiesX.ListParametersInst(elem)
                Dim str_5 As String = ElementPropertiesX.ListParametersType(elem)

                ' A new form is made for each element and disposed after ShowDialog returns, so
                ' each dialog is modal and the next element waits until it is closed.
                Dim FORM As New ElementProperties_FORM
                With FORM
                    .SetFormValue(str_1, str_2, str_3, str_4, str_5)
                    .ShowDialog()
                    .Dispose()
                End With
            Next elem

            'return
            Return Result.Succeeded

_exit_:
            Return Result.Failed

_err_:
            If Err.Number <> 19771977 Then
                MsgBox("Unable to show element properties. Please report this error." & vbCrLf & vbCrLf & "Error: " & Err.Number & " - " & Err.Description)
            End If
            GoTo _exit_

        End Function

    End Class


End Namespace
