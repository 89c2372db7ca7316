' Lists the imported DWG/DXF elements in the Revit document and lets the user delete the ones they
' pick. Execute walks either the current selection or every element of the document. It passes
' each element to myFUNCTION_DoCheck, which decides whether the element is an import and returns a
' display name for it. Execute collects each match into a string table and hands it to
' ManageImportedDwg_FORM. It then deletes the element ids read back from the form's selected list
' items, checking the licence before every deletion.
Imports Autodesk.Revit
Imports Autodesk.Revit.Parameters

Namespace welneVia
Public Class ManageImportedDWG
    Implements Autodesk.Revit.IExternalCommand
    Public Function Execute(ByVal commandData As Autodesk.Revit.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.ElementSet) As Autodesk.Revit.IExternalCommand.Result Implements Autodesk.Revit.IExternalCommand.Execute
        ' Any runtime error from here on jumps to Err_Handler, which returns Failed; the normal
        ' path always leaves through Exit_Function and returns Succeeded.
        On Error GoTo Err_Handler
        ' ----------------------
        ' set your default values
        ' ----------------------
        Dim app As Autodesk.Revit.Application = commandData.Application
        Dim doc As Autodesk.Revit.Document = app.ActiveDocument
        Dim active_Selection As Selection = doc.Selection
        Dim selected_ElementSet As ElementSet = active_Selection.Elements

        ' ------------------------------------
        ' check your revit license if required
        ' ------------------------------------
        If CheckKey(app) < 99 Then
            GoTo Exit_Function
        End If

        ' --------------------------
        ' manage multiple dwg links
        ' --------------------------
        Dim i As Integer = 0
        ' i_all is the number of elements to scan, shown to the user in the confirmation and
        ' passed to the checker; i_dwg counts matches found so far and sizes the data table.
        Dim i_all As Integer = 0
        Dim i_dwg As Integer = 0
        Dim i_status As Integer = 0
        Dim strMessage As String = ""
        Dim msg1 As String = ""
        Dim msg2 As String = ""
        Dim myElementIterator As IEnumerator

        ' ------------------
        ' get total elements
        ' whether selected or all
        ' and set iterator based
        ' on all or selected
        ' ------------------
        If selected_ElementSet.Size > 0 Then
            ' ------------------------------------------------------
            ' -- checking elements
            i_all = selected_ElementSet.Size
            msg1 = myFUNCTION_GetResource("2017_ManageDWGSelected")
            msg2 = myFUNCTION_GetResource("2011_IncludeSelection")
            ' The resource text's "{0}" placeholder is replaced with the element count, so a
            ' selection of 3 shows "(... 3 ...)" under the first message.
            strMessage = msg1 & vbNewLine & "(" & msg2.Replace("{0}", i_all.ToString) & ")"

            Dim myDialog As MsgBoxResult = MsgBox(strMessage, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information)
            ' cancelled by user
            If myDialog = MsgBoxResult.Cancel Then
                ' ---------------------------
                ' ce annule par l'utilisateur
                ' ---------------------------
                GoTo Exit_Function
            End If
            ' The selection's own iterator is used, so only the selected elements are scanned.
            myElementIterator = selected_ElementSet.ForwardIterator
        Else
            ' ------------------------
            'no elements selected by user
            ' ------------------------
            myElementIterator = doc.Elements
            myElementIterator.Reset()
            Do While myElementIterator.MoveNext()
                i_all += 1
            Loop
            msg1 = myFUNCTION_GetResource("2018_ManageDWGAll")
            msg2 = myFUNCTION_GetResource("2012_IncludeProject")
            strMessage = msg1 & vbNewLine & "(" & msg2.Replace("{0}", i_all.ToString) & ")"

            '-----------------------
            ' cancelled by user
            ' ----------------------
            If MsgBox(strMessage, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information) = MsgBoxResult.Cancel Then GoTo Exit_Function

        End If
        ' ------------------------------------------------------
        ' checking each element
        Dim dwgFullDataArray(4, 0) As String
        Dim dwgType As String
        Dim el_i As Element

        ' ------------------
        ' walk thru elementset
        ' ------------------
        myElementIterator.Reset()
        i = 0
        Do While myElementIterator.MoveNext()
            i = i + 1
            el_i = myElementIterator.Current
            dwgType = ""

            ' ----------------
            ' checking element
            ' whether is a dwg
            ' ----------------
            i_status = myFUNCTION_DoCheck(doc, el_i, i, i_all, dwgType)
            Select Case i_status
                Case 0
                    ' ------------------------------------
                    ' false = not an imported dwg/instance
                    ' ------------------------------------
                Case 1
                    ' --------------
                    ' it is a dwg
                    ' --------------
                    i_dwg = i_dwg + 1
                    Dim pSet As ParameterSet = el_i.Parameters
                    Dim s_0 As String = "<Not known>"
                    Dim s_1 As String = "<Not known>"
                    ' Every parameter stored as an ElementId is resolved against the document. s_0
                    ' keeps the name of the last one that resolves, or stays "<Not known>".
                    For Each p As Parameter In pSet
                        Dim param_name As String = p.Definition.Name
                        Dim param_storageType As StorageType = p.StorageType
                        Dim param_storageType2 As String = p.StorageType.ToString
                        Dim param_value As String = p.ToString
                        If param_storageType = StorageType.ElementId Then
                            Dim e_dwg As Element = doc.Element(p.AsElementId)
                            If Not IsNothing(e_dwg) Then
                                s_0 = e_dwg.Name
                            End If
                        End If
                    Next

                    ' ------------------------
                    ' adding the element infos
                    ' into the data array
                    ' ------------------------
                    ReDim Preserve dwgFullDataArray(4, i_dwg)
                    dwgFullDataArray(0, i_dwg - 1) = el_i.Id.Value.ToString
                    dwgFullDataArray(1, i_dwg - 1) = i_dwg.ToString
                    dwgFullDataArray(2, i_dwg - 1) = dwgType
                    dwgFullDataArray(3, i_dwg - 1) = s_0
            End Select
        Loop

        ' ----------------------------------------
        ' now give the user possibility to
        ' inspect the usage and delete the link
        ' ----------------------------------------
        If i_dwg > 0 Then
            Dim strStat As String
            Dim myDialogResult As System.Windows.Forms.DialogResult  ' indicates if one item was selected or cancelled
Label_CheckAgain:
            ' ---------
            ' Form call
            ' ---------
            Dim myForm = New ManageImportedDwg_FORM
            With myForm
                .SetFormValue(doc, dwgFullDataArray)
                .ShowDialog()
            End With
            myDialogResult = myForm.DialogResult
            ' -------
            ' process the current dialog result
            ' --------------------------------
            If myDialogResult = Windows.Forms.DialogResult.Yes Then
                ' ----------------
                ' item was selected
                Dim n As Integer = myForm.ListView_Dwg.SelectedItems.Count
                If n > 0 Then
                    For ii = 1 To n
                        ' ------------------
                        ' check the license again
                        ' --------------------
                        If CheckKey(app) < 99 Then
                            GoTo Exit_Function
                        End If

                        Dim mySelection As String = myForm.ListView_Dwg.SelectedItems(ii - 1).ToString
                        ' The id is cut out of the item's string by starting at character 16 and
                        ' dropping the last character. For "ListViewItem: {12345}" (21
                        ' characters), Mid(…, 16, 5) gives "12345". Val then reads leading digits
                        ' and ignores the rest.
                        Dim strElementId As String = Mid(mySelection, 16, Len(mySelection) - 16)
                        Dim myElementId As Integer = CInt(Val(strElementId))
                        ' ------------------
                        ' delete the selected dwg
                        ' ------------------
                        Dim elId As ElementId
                        elId.Value = myElementId
                        doc.Delete(elId)
                    Next
                    ' Selections are cleared after all deletions; the count reported next is n,
                    ' the number of items that were selected.
                    myForm.ListView_Dwg.SelectedItems.Clear()
                    ' ----------------
                    ' dwgs have been deleted
                    ' ----------------
                    strStat = myFUNCTION_GetResource("2019_SelectedDWGsDeleted")
                    strMessage = strStat.Replace("{0}", n.ToString)
                    MsgBox(strMessage, MsgBoxStyle.Information)
                Else
                    ' --------------
                    ' no element was selected by user
                    ' -------------
                    myFUNCTION_MsgBox("2008_NoDWGsWereSelected", MsgBoxStyle.Exclamation)
                    ' With nothing selected, the user is warned and the list is shown again,
                    ' repeating until they pick items or close the form with a non-Yes result.
                    GoTo Label_CheckAgain
                End If
            Else
                ' nothing - canceled
            End If
        Else
            ' --------------
            ' no files were found
            ' --------------
            myFUNCTION_MsgBox("2007_NoDWGsWereFound", MsgBoxStyle.Exclamation)
            GoTo Exit_Function

        End If
Exit_Function:
        Return Autodesk.Revit.IExternalCommand.Result.Succeeded
Err_Handler:
        ' An error numbered 19771977 ends the command silently as Failed. Any other error shows
        ' its number and description with the id of the element being processed, or an empty id if
        ' none was reached yet.
        If Err.Number <> 19771977 Then
            MsgBox("Unable to manage imported DWGs. Please report this error." & vbNewLine & vbNewLine & _
               "Error: " & Err.Number & " - " & Err.Description & _
               vbNewLine & "Id: " & If(el_i Is Nothing, "", CStr(el_i.Id.Value)))
        End If
        Return Autodesk.Revit.IExternalCommand.Result.Failed
    End Function ' Execute


    ''' <summary>
    ''' Returns 1 when the element looks like an imported DWG/DXF, otherwise 0, and sets dwg_Name as
    ''' a side result. The i and i_all arguments are only used to compute a percentage locally.
    ''' </summary>
    Private Function myFUNCTION_DoCheck(ByVal RevitDocument As Document, ByVal my_Element As Element, ByVal i As Integer, ByVal i_all As Integer, ByRef dwg_Name As String) As Integer
        dwg_Name = "<Not available>"
        Dim bolCheck As Boolean

        Dim p As Integer

        Dim my_Type As Symbol
        myFUNCTION_DoCheck = 0
        bolCheck = False

        Dim percentage As Integer = CInt((i / i_all) * 100)
        Dim strName As String = "xxx"

        ' ------------------------------------------------------
        ' checking each element by using its category property
        ' or name parameter depending on category existence
        ' -------------------------------------------------------
        If Not my_Element.Category Is Nothing Then
            strName = my_Element.Category.Name
        ElseIf Not my_Element.ObjectType Is Nothing Then
            strName = my_Element.ObjectType.Name
        Else
            strName = my_Element.Name
        End If

        ' InStr returns a position or 0, so Or-ing the four results is nonzero when any extension
        ' occurs; the test is case-sensitive apart from the two listed spellings. For a category
        ' named "site plan.dwg", InStr finds ".dwg" at 10, so the result is 10 and the element
        ' counts as a DWG.
        If (InStr(strName, ".dwg") Or InStr(strName, ".DWG") Or InStr(strName, ".dxf") Or InStr(strName, ".DXF")) <> 0 Then
            dwg_Name = strName
            myFUNCTION_DoCheck = 1
        Else
            ' try another approach
            my_Type = my_Element.ObjectType
            If Not my_Type Is Nothing Then
                ' The fallback only works when the type has this built-in parameter stored as a
                ' string; a missing parameter is treated as StorageType.None and the element is
                ' rejected.
                Dim symbolParam As Parameter = my_Type.Parameter(CType(-1002003, BuiltInParameter))
                Dim myStorageType As StorageType = If(symbolParam Is Nothing, StorageType.None, symbolParam.StorageType)
                If myStorageType = StorageType.String Then
                    Dim stringValue As String = symbolParam.AsString
                    strName = stringValue
                    Dim strFind As String = "xxx"
                    ' ------------------
                    ' checking multilingual Revit
                    ' ------------
                    For p = 1 To 3
                        If p = 1 Then strFind = "Import Symbol"
                        If p = 2 Then strFind = "Importiertes Symbol"
                        If p = 3 Then strFind = "Importált jel"
                        If InStr(strName, strFind) <> 0 Then
                            dwg_Name = "SYMB" & Replace(strName, strFind, "")
                            myFUNCTION_DoCheck = 1
                            Exit For
                        End If
                    Next
                End If
            End If

        End If
    End Function
End Class
End Namespace
