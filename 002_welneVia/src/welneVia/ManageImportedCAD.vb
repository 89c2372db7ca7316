' Lists imported CAD and similar elements in the active Revit document and deletes the ones the
' user picks. Execute works on either the current selection or every non-type element, and asks
' for confirmation showing the count. It passes each element to myFUNCTION_DoCheck, which
' classifies it by name and returns the name and format through ByRef arguments. Matches are
' collected in the string table Elem_Entry, which ManageImportedCAD_FORM.SetFormValue turns into
' list rows. Each selected row's text is the element Id and drives the deletion. CheckKey must
' return at least 99 before the scan and again before each deletion.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.DB.Architecture
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Selection
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes

Namespace welneVia
''' <summary>
''' In automatic transaction mode Revit opens the transaction around Execute. The deletes therefore
''' need no explicit Transaction: they are committed when Succeeded is returned and rolled back when
''' Failed is returned.
''' </summary>
<TransactionAttribute(TransactionMode.Automatic)> _
<RegenerationAttribute(RegenerationOption.Manual)> _
<JournalingAttribute(JournalingMode.UsingCommandData)> _
Public Class ManageImportedCAD
    Implements Autodesk.Revit.UI.IExternalCommand

    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, ByRef message As String, ByVal elements As Autodesk.Revit.DB.ElementSet) As Autodesk.Revit.UI.Result Implements Autodesk.Revit.UI.IExternalCommand.Execute

        ' Every runtime error jumps to ErrorExit. For most error numbers that handler resumes at
        ' the statement after the failing one, so the scan or deletion loop carries on.
        On Error GoTo ErrorExit

        Dim application As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim RevitDocument As Document = commandData.Application.ActiveUIDocument.Document
        ' The size of the current selection decides whether only selected elements or the whole
        ' project is examined.
        Dim selectElemSet As ElementSet = commandData.Application.ActiveUIDocument.Selection.Elements

        Dim my_Answer As String
        Dim my_AllDwg_Nr As Integer

        Dim rvtElems As FilteredElementCollector
        Dim rvtElemIter As IEnumerator
        Dim rvtElemsFilter As ElementIsElementTypeFilter
        Dim i As Integer
        Dim i_Entry As Integer
        Dim rvtElem As Autodesk.Revit.DB.Element
        Dim elementType As Autodesk.Revit.DB.Element
        Dim my_Param_Set As ParameterSet
        Dim my_Param As Parameter
        Dim my_Param_name As String
        Dim my_Param_type As StorageType
        Dim my_Param_tname As String
        Dim my_Param_val As String
        Dim my_Param_Value As String
        Dim my_Param_val_typename As String
        Dim my_dwg_name As String
        Dim my_dwg_format As String

        Dim myManageImportedCAD_FORM As ManageImportedCAD_FORM
        Dim myManageImportedCAD_Id As Integer
        Dim myManageImportedCAD_Info As String

        Dim myFormula_Info As String   ' additional user information box
        Dim my_user_info As String   ' user information box details

        Dim tElemId As ElementId
        Dim Elem_Result As Integer

        Dim j As Integer
        Dim j_all As Integer

        Dim aKey As Integer
        ' NoKeyExit returns Succeeded, so a key check below 99 or a cancelled prompt ends quietly
        ' instead of reporting a failure.
        aKey = CheckKey(application)
        If aKey < 99 Then
            GoTo NoKeyExit
        End If

        ' initialize value
        Elem_Result = 0

        j_all = 0
        i_Entry = 0

        ' check what to import (if multiple elements are selected)
        myManageImportedCAD_Info = ""
        myFormula_Info = ""

        my_user_info = ""

        ' With a selection, its Size is the count shown to the user.
        If selectElemSet.Size > 0 Then
            j_all = selectElemSet.Size

            ' Info about selection
            myManageImportedCAD_Info = myFUNCTION_GetResource("2017_ManageCADSelected")
            myFormula_Info = myFUNCTION_GetResource("2011_IncludeSelection")
            my_user_info = myManageImportedCAD_Info & vbCrLf & "(" & myFormula_Info.Replace("{0}", j_all.ToString) & ")"

            If (MsgBox(my_user_info, vbOKCancel) = vbCancel) Then
                GoTo NoKeyExit
            End If

            ' For a selection, the ElementSet iterator is used directly. It is rewound before the
            ' scan.
            rvtElemIter = selectElemSet.ForwardIterator()
        Else
            ' Info about project
            rvtElemsFilter = New ElementIsElementTypeFilter(True)
            rvtElems = New FilteredElementCollector(RevitDocument)
            rvtElems.WherePasses(rvtElemsFilter)

            ' The collector has no count here, so the iterator is walked once just to count the
            ' elements for the confirmation text. The Reset calls further down rewind it for the
            ' real scan.
            rvtElemIter = rvtElems.GetElementIterator()
            rvtElemIter.Reset()
            While rvtElemIter.MoveNext()
                j_all = j_all + 1
            End While

            myManageImportedCAD_Info = myFUNCTION_GetResource("2018_ManageCADAll")
            myFormula_Info = myFUNCTION_GetResource("2012_IncludeProject")
            my_user_info = myManageImportedCAD_Info & vbCrLf & "(" & myFormula_Info.Replace("{0}", j_all.ToString) & ")"

            If (MsgBox(my_user_info, vbOKCancel) = vbCancel) Then
                GoTo NoKeyExit
            End If
        End If

        ' Layout of Elem_Entry: rows 0 to 4 hold Id, running number, name, format and referenced
        ' type name, and each column is one match. The table starts with a single empty column.
        Dim Elem_Entry(5, 0) As String

        rvtElemIter.Reset()

        i = 0
        rvtElemIter.Reset()
        While rvtElemIter.MoveNext()
            i = i + 1

            rvtElem = rvtElemIter.Current
            my_dwg_name = ""
            my_dwg_format = ""
            ' The empty strings set just above are replaced by myFUNCTION_DoCheck, which writes
            ' its own defaults first. A result of 1 means a match.
            Elem_Result = myFUNCTION_DoCheck(RevitDocument, rvtElem, i, j_all, my_dwg_name, my_dwg_format)

            Select Case Elem_Result
                Case 0         ' not DWG or DXF

                Case 1          ' dwg or dxf

                    i_Entry = i_Entry + 1

                    my_Param_Set = rvtElem.Parameters
                    ' After the loop, my_Param_val_typename holds the name of the element
                    ' referenced by the last ElementId parameter that resolves to an element. It
                    ' stays "<Not known>" if none does.
                    my_Param_val_typename = "<Not known>"
                    my_Param_Value = "<Not known>"
                    For Each my_Param In my_Param_Set
                        my_Param_name = my_Param.Definition.Name
                        my_Param_type = my_Param.StorageType
                        my_Param_tname = my_Param.StorageType.ToString
                        my_Param_val = my_Param.ToString

                        Select Case my_Param_type
                            Case StorageType.ElementId
                                elementType = RevitDocument.Element(my_Param.AsElementId)
                                If Not IsNothing(elementType) Then
                                    my_Param_val_typename = elementType.Name
                                End If
                            Case Else
                        End Select
                    Next

                    ' ReDim Preserve can only grow the last dimension, which is why entries are
                    ' columns. After the ReDim the upper bound is i_Entry while the data goes into
                    ' column i_Entry-1, so one empty column always trails. Example: after 3
                    ' matches, columns 0 to 2 are filled, column 3 is empty and UBound is 3.
                    ReDim Preserve Elem_Entry(5, i_Entry)

                    Elem_Entry(0, i_Entry - 1) = rvtElem.Id.IntegerValue.ToString
                    ' The running number starts at 1, while the column index starts at 0.
                    Elem_Entry(1, i_Entry - 1) = i_Entry.ToString

                    Elem_Entry(2, i_Entry - 1) = my_dwg_name
                    Elem_Entry(3, i_Entry - 1) = my_dwg_format
                    Elem_Entry(4, i_Entry - 1) = my_Param_val_typename

            End Select

        End While
        ' Past the scan no element is handled, so an error reports no Id.
        rvtElem = Nothing

        If i_Entry > 0 Then

' This label is the target used to reopen a fresh dialog when nothing was selected.
CreateNewForm:


            myManageImportedCAD_FORM = New ManageImportedCAD_FORM

            With myManageImportedCAD_FORM
                .SetFormValue(RevitDocument, Elem_Entry)
                .ShowDialog()
            End With

            ' Only a Yes result leads to deletion. Any other result goes straight to disposing the
            ' form.
            If myManageImportedCAD_FORM.DialogResult = Windows.Forms.DialogResult.Yes Then
                ' The count is taken once, before any deletion, and is reused in the closing
                ' message.
                my_AllDwg_Nr = myManageImportedCAD_FORM.ListView_Dwg.SelectedItems.Count

                If my_AllDwg_Nr > 0 Then

                    For j = 1 To my_AllDwg_Nr Step 1
                        ' The key is checked again before every single deletion.
                        If CheckKey(application) < 99 Then
                            GoTo NoKeyExit
                        End If

                        ' The item's text is the element Id.
                        my_Answer = myManageImportedCAD_FORM.ListView_Dwg.SelectedItems.Item(j - 1).Text
                        ' Val reads the leading number of the text, which is the Id.IntegerValue
                        ' string written into row 0 of the table.
                        myManageImportedCAD_Id = Val(my_Answer)

                        tElemId = New ElementId(myManageImportedCAD_Id)
                        RevitDocument.Delete(tElemId)

                    Next

                    myManageImportedCAD_FORM.ListView_Dwg.SelectedItems.Clear()

                    myManageImportedCAD_Info = myFUNCTION_GetResource("2019_SelectedDWGsDeleted")
                    ' The {0} placeholder in the resource text becomes the number of deleted
                    ' entries.
                    my_user_info = myManageImportedCAD_Info.Replace("{0}", my_AllDwg_Nr.ToString)

                    MsgBox(my_user_info, MsgBoxStyle.Information)
                Else
                    ' With no row selected, the form is disposed and a new one is built, so the
                    ' dialog keeps reappearing until rows are picked or it closes without Yes.
                    myFUNCTION_MsgBox("2008_NoDWGsWereSelected", vbExclamation)
                    myManageImportedCAD_FORM.Dispose()
                    GoTo CreateNewForm
                End If
            End If
            myManageImportedCAD_FORM.Dispose()
        Else
            ' If no element matched, the user is told and the command ends as Succeeded.
            myFUNCTION_MsgBox("2007_NoDWGsWereFound", vbInformation)
            GoTo NoKeyExit
        End If

        Return Result.Succeeded

NoKeyExit:
        Return Result.Succeeded

ErrorExit:
        ' Error number 19771977 skips the message and falls through to return Failed. Every other
        ' error shows its number, description and the current element's Id (when there is one),
        ' then resumes.
        Select Case Err.Number
            Case 19771977
            Case Else
                MsgBox("Unable to handle following element and it will be skipped. Please report it, helping to optimize the process." & vbCrLf & vbCrLf _
                       & "Error: " & Err.Number & " - " & Err.Description & vbCrLf _
                       & "Id: " & If(rvtElem Is Nothing, "", CStr(rvtElem.Id.IntegerValue)) _
                       , vbExclamation)
                Resume Next
        End Select

        Return Result.Failed
    End Function


    ' self made functions

    Private Function myFUNCTION_DoCheck(ByVal RevitDocument As Autodesk.Revit.DB.Document, ByVal my_Element As Autodesk.Revit.DB.Element, ByVal i As Integer, ByVal i_all As Integer, ByRef dwg_Name As String, ByRef dwg_Format As String) As Integer

        ' These defaults are what a non-matching element returns through the ByRef arguments,
        ' along with a result of 0.
        dwg_Name = "<Not available>"
        dwg_Format = "<>"

        Dim myResult As Integer
        myResult = 0

        Dim bCopy As Boolean
        bCopy = False


        Dim my_percentage As Integer

        my_percentage = Math.Round(i / i_all * 100)


        Dim sFam As String
        sFam = "xxx"

        ' The category name is checked first. An element without a category falls back to its own
        ' name.
        If my_Element.Category IsNot Nothing Then
            sFam = my_Element.Category.Name
        Else : sFam = my_Element.Name
        End If

        ' CompareMethod.Text makes these checks case-insensitive. The extensions are tested in the
        ' order dwg, dxf, dgn, sat, skp, and the first hit wins. Example: a category named
        ' "Site.DWG" gives name "Site.DWG", format "dwg" and result 1.
        If InStr(sFam, ".dwg", CompareMethod.Text) > 0 Then

            dwg_Name = sFam
            dwg_Format = "dwg"
            myResult = 1
        Else
            If InStr(sFam, ".dxf", CompareMethod.Text) > 0 Then

                dwg_Name = sFam
                dwg_Format = "dxf"
                myResult = 1
            Else
                If InStr(sFam, ".dgn", CompareMethod.Text) > 0 Then

                    dwg_Name = sFam
                    dwg_Format = "dgn"
                    myResult = 1
                Else
                    If InStr(sFam, ".sat", CompareMethod.Text) > 0 Then

                        dwg_Name = sFam
                        dwg_Format = "sat"
                        myResult = 1
                    Else
                        If InStr(sFam, ".skp", CompareMethod.Text) > 0 Then

                            dwg_Name = sFam
                            dwg_Format = "skp"
                            myResult = 1
                        Else

                            Dim doc_type As ElementType
                            ' If no extension matched, the element's type is looked up. TryCast
                            ' yields Nothing when the type is missing or is not an ElementType.
                            doc_type = TryCast(RevitDocument.Element(my_Element.GetTypeId()), ElementType)

                            If doc_type IsNot Nothing Then
                                Dim Param_Impo_Symbol As Parameter
                                ' The type's family name parameter is read only when its storage
                                ' is String.
                                Param_Impo_Symbol = doc_type.Parameter(BuiltInParameter.SYMBOL_FAMILY_NAME_PARAM)
                                If Param_Impo_Symbol IsNot Nothing Then
                                    Dim Param_Impo_Symbol_Storage As StorageType
                                    Param_Impo_Symbol_Storage = Param_Impo_Symbol.StorageType

                                    Select Case Param_Impo_Symbol_Storage
                                        Case StorageType.String

                                            Dim my_Import_Symbol As String
                                            my_Import_Symbol = Param_Impo_Symbol.AsString

                                            sFam = my_Import_Symbol

                                            Dim my_search_for As String
                                            my_search_for = "xxx"

                                            ' The three labels are tried in turn, and the loop
                                            ' stops at the first one found. Here InStr uses the
                                            ' default binary comparison, so the match is
                                            ' case-sensitive.
                                            For ii = 1 To 3 Step 1
                                                If ii = 1 Then
                                                    my_search_for = "Import Symbol"
                                                End If

                                                If ii = 2 Then
                                                    my_search_for = "Importiertes Symbol"
                                                End If

                                                If ii = 3 Then
                                                    my_search_for = "Importált jel"
                                                End If

                                                ' InStr returns the match position, and any non-zero
                                                ' position counts as True. The label is removed and
                                                ' "SYMB" is prefixed: "Import Symbol" alone becomes
                                                ' "SYMB". The format stays "<>".
                                                If InStr(sFam, my_search_for) Then
                                                    dwg_Name = "SYMB" & Replace(sFam, my_search_for, "")
                                                    myResult = 1
                                                    Exit For
                                                End If
                                            Next
                                    End Select
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If

        ' Returns 1 for any match, otherwise 0.
        Return myResult

    End Function

End Class
End Namespace
