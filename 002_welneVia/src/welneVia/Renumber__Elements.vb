' Implements three Revit external commands that renumber doors, windows or rooms, each passing a
' type code of 1, 2 or 3 into one shared routine. That routine gathers candidates from the current
' selection, or from every non-type element in the project when nothing is selected, and asks the
' user to confirm. It keeps the elements whose category matches the code. It then sorts those with
' a numeric number value and rewrites their values as a gapless run starting at the smallest
' existing number. CheckKey gates the whole run and is called again every tenth element; any error
' ends up in the calling command's handler.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

Namespace welneVia
''' <summary>
''' The automatic transaction mode lets Revit wrap the whole command in one transaction, so the
''' parameter writes further down need no explicit transaction of their own.
''' </summary>
<Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Automatic), Journaling(JournalingMode.UsingCommandData)> _
Public Class Renumber_Doors
    Implements IExternalCommand
#Region "Renumber Doors"
    'Renumbers doors in the selection or in the project
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, _
    ByRef message As String, _
    ByVal elements As Autodesk.Revit.DB.ElementSet) _
    As Autodesk.Revit.UI.Result _
    Implements IExternalCommand.Execute
        ' Any runtime error here or inside RenumberStart jumps to the handler below, so the
        ' command never throws back to Revit.
        On Error GoTo myErrorHandler
        Dim RevitApplication As Autodesk.Revit.ApplicationServices.Application
        RevitApplication = commandData.Application.Application
        Dim RevitDocument As Autodesk.Revit.DB.Document
        RevitDocument = commandData.Application.ActiveUIDocument.Document
        Dim my_Selection As Autodesk.Revit.DB.ElementSet
        ' The current selection decides the scope: a non-empty set limits the run to those
        ' elements, and an empty set makes RenumberStart scan the whole project.
        my_Selection = commandData.Application.ActiveUIDocument.Selection.Elements
        Dim DoWiRo As Integer
        ' The code 1 picks doors; RenumberStart, myFUNCTION_GetRightElements and
        ' myFUNCTION_ReNumber all branch on this value.
        DoWiRo = 1

        RenumberStart(RevitApplication, RevitDocument, my_Selection, DoWiRo)

        Execute = Autodesk.Revit.UI.Result.Succeeded
        Exit Function
myErrorHandler:
        Select Case Err.Number
            ' Error number 19771977 returns Failed silently, while every other error first shows
            ' its number and description; the message argument is never filled.
            Case 19771977
                Execute = Autodesk.Revit.UI.Result.Failed
            Case Else
                MsgBox("Unable to renumber doors. Please report this error." & vbCrLf & vbCrLf & "Error: " & Err.Number & " - " & Err.Description & vbCrLf)
                Execute = Autodesk.Revit.UI.Result.Failed
        End Select
    End Function
#End Region

End Class

<Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Automatic), Journaling(JournalingMode.UsingCommandData)> _
Public Class Renumber_Windows
    Implements IExternalCommand
#Region "Renumber Windows"
    'Renumbers windows in the selection or in the project
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, _
    ByRef message As String, _
    ByVal elements As Autodesk.Revit.DB.ElementSet) _
    As Autodesk.Revit.UI.Result _
    Implements IExternalCommand.Execute
        On Error GoTo myErrorHandler
        Dim RevitApplication As Autodesk.Revit.ApplicationServices.Application
        RevitApplication = commandData.Application.Application
        Dim RevitDocument As Autodesk.Revit.DB.Document
        RevitDocument = commandData.Application.ActiveUIDocument.Document
        Dim my_Selection As Autodesk.Revit.DB.ElementSet
        my_Selection = commandData.Application.ActiveUIDocument.Selection.Elements
        Dim DoWiRo As Integer
        ' The code 2 selects the windows category and the same parameter as doors.
        DoWiRo = 2

        RenumberStart(RevitApplication, RevitDocument, my_Selection, DoWiRo)

        Execute = Autodesk.Revit.UI.Result.Succeeded
        Exit Function
myErrorHandler:
        Select Case Err.Number
            Case 19771977
                Execute = Autodesk.Revit.UI.Result.Failed
            Case Else
                MsgBox("Unable to renumber windows. Please report this error." & vbCrLf & vbCrLf & "Error: " & Err.Number & " - " & Err.Description & vbCrLf)
                Execute = Autodesk.Revit.UI.Result.Failed
        End Select
    End Function
#End Region

End Class

<Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Automatic), Journaling(JournalingMode.UsingCommandData)> _
Public Class Renumber_Rooms
    Implements IExternalCommand
#Region "Renumber Rooms"
    'Renumbers rooms in the selection or in the project
    Public Function Execute(ByVal commandData As Autodesk.Revit.UI.ExternalCommandData, _
    ByRef message As String, _
    ByVal elements As Autodesk.Revit.DB.ElementSet) _
    As Autodesk.Revit.UI.Result _
    Implements IExternalCommand.Execute
        On Error GoTo myErrorHandler
        Dim RevitApplication As Autodesk.Revit.ApplicationServices.Application
        RevitApplication = commandData.Application.Application
        Dim RevitDocument As Autodesk.Revit.DB.Document
        RevitDocument = commandData.Application.ActiveUIDocument.Document
        Dim my_Selection As Autodesk.Revit.DB.ElementSet
        my_Selection = commandData.Application.ActiveUIDocument.Selection.Elements
        Dim DoWiRo As Integer
        ' The code 3 selects the rooms category and the second built-in parameter in
        ' myFUNCTION_ReNumber.
        DoWiRo = 3

        RenumberStart(RevitApplication, RevitDocument, my_Selection, DoWiRo)

        Execute = Autodesk.Revit.UI.Result.Succeeded
        Exit Function
myErrorHandler:
        Select Case Err.Number
            Case 19771977
                Execute = Autodesk.Revit.UI.Result.Failed
            Case Else
                MsgBox("Unable to renumber rooms. Please report this error." & vbCrLf & vbCrLf & "Error: " & Err.Number & " - " & Err.Description & vbCrLf)
                Execute = Autodesk.Revit.UI.Result.Failed
        End Select
    End Function
#End Region

End Class

''' <summary>
''' Holds the shared workflow behind all three commands: collect, filter by category, then renumber.
''' </summary>
Public Module Renumber__Elements

    Public Sub RenumberStart(ByVal RevitApplication As Autodesk.Revit.ApplicationServices.Application, ByVal RevitDocument As Autodesk.Revit.DB.Document, ByVal my_Selection As Autodesk.Revit.DB.ElementSet, ByVal DoWiRo As Integer) 'Integer = #

        ' Nothing runs, and no message appears, unless CheckKey returns at least 99; an early exit
        ' still lets the command report Succeeded.
        If CheckKey(RevitApplication) >= 99 Then

            Dim my_ES_Elements As Autodesk.Revit.DB.ElementSet = RevitApplication.Create.NewElementSet
            Dim Counter As Integer
            Dim my_Element As Autodesk.Revit.DB.Element
            Dim myStringUIMessage, myStringUIAllMessage, myStringUISelMessage As String
            Dim myElementCounter, myElementCounted As Integer
            Dim myAllRoomsInteger As Integer
            Dim myTitleRenumber As String

            myElementCounter = 0
            myAllRoomsInteger = 0
            myElementCounted = 0
            myStringUIAllMessage = ""
            myStringUISelMessage = ""
            myStringUIMessage = ""

            ' This placeholder stays as the title only when the code is outside 1 to 3.
            myTitleRenumber = "DoWiRo"
            Select Case DoWiRo
                Case 1
                    myTitleRenumber = "doors"
                Case 2
                    myTitleRenumber = "windows"
                Case 3
                    myTitleRenumber = "rooms"
            End Select

            'First: count all elements in current document!!!
            If my_Selection.Size > 0 Then
                ' This counts every selected element, whatever its category, so the confirmation
                ' shows the raw selection size.
                myElementCounted = my_Selection.Size
                myStringUIAllMessage = "Update all " & myTitleRenumber & " of the selection!"
                myStringUISelMessage = "Selection includes {0} miscellaneous elements."
                myStringUIMessage = myStringUIAllMessage & vbCrLf & "(" & myStringUISelMessage.Replace("{0}", myElementCounted.ToString) & ")"

                If MsgBox(myStringUIMessage, MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                    Exit Sub
                End If


                For Each my_Element In my_Selection
                    myElementCounter = myElementCounter + 1
                    ' Every tenth element CheckKey is called again, and a result below 99 stops
                    ' the sub before any number is written.
                    If myElementCounter Mod 10 = 0 Then
                        If CheckKey(RevitApplication) < 99 Then
                            Exit Sub
                        End If
                    End If

                    ' The set is passed in and returned, and since ElementSet is a reference type
                    ' the same object collects each match.
                    my_ES_Elements = myFUNCTION_GetRightElements(RevitDocument, my_ES_Elements, my_Element, DoWiRo)
                Next
            Else
                Dim my_Filter As Autodesk.Revit.DB.ElementIsElementTypeFilter
                ' Passing True inverts the filter, so the collector yields only element instances
                ' and never element types.
                my_Filter = New Autodesk.Revit.DB.ElementIsElementTypeFilter(True)
                Dim FEC_allMiscElements As New Autodesk.Revit.DB.FilteredElementCollector(RevitDocument)
                FEC_allMiscElements.WherePasses(my_Filter)

                Dim myElementIterator As System.Collections.IEnumerator = FEC_allMiscElements.GetElementIterator()

                ' The first pass only counts, because the user must confirm against the project
                ' total before any filtering work is done.
                While myElementIterator.MoveNext
                    myElementCounted = myElementCounted + 1
                End While
                myStringUIAllMessage = "Update all " & myTitleRenumber & " of the project!"
                myStringUISelMessage = "Project includes {0} miscellaneous elements."
                myStringUIMessage = myStringUIAllMessage & vbCrLf & "(" & myStringUISelMessage.Replace("{0}", myElementCounted.ToString) & ")"

                If MsgBox(myStringUIMessage, MsgBoxStyle.OkCancel) = MsgBoxResult.Cancel Then
                    Exit Sub
                End If

                ' Reset rewinds the same iterator so the second pass visits the elements that were
                ' just counted.
                myElementIterator.Reset()
                While myElementIterator.MoveNext
                    myElementCounter = myElementCounter + 1
                    If myElementCounter Mod 10 = 0 Then
                        If CheckKey(RevitApplication) < 99 Then
                            Exit Sub
                        End If
                    End If
                    my_Element = myElementIterator.Current
                    my_ES_Elements = myFUNCTION_GetRightElements(RevitDocument, my_ES_Elements, my_Element, DoWiRo)
                End While
            End If

            ' The count now covers only elements in the chosen category, replacing the earlier raw
            ' total.
            myElementCounted = my_ES_Elements.Size

            ' With no matches the user is told so and myFUNCTION_ReNumber is never called.
            Select Case myElementCounted
                Case 0
                    MsgBox("NO " & myTitleRenumber & " were found!")
                    Exit Sub
            End Select

            ' The returned count includes only matched elements whose number was numeric. For
            ' example, 6 doors of which 2 have empty values give "renumbered 4 of 6".
            Counter = myFUNCTION_ReNumber(RevitDocument, my_ES_Elements, DoWiRo)

            MsgBox("welneVia renumbered " & Counter & " of " & myElementCounted & " " & myTitleRenumber & "!")
        End If

    End Sub

    Private Function myFUNCTION_GetRightElements(ByVal RevitDocument As Autodesk.Revit.DB.Document, ByVal my_ES_Elements As Autodesk.Revit.DB.ElementSet, ByVal my_Element As Autodesk.Revit.DB.Element, ByVal DoWiRo As Integer) As Autodesk.Revit.DB.ElementSet

        Dim _right_cat As Autodesk.Revit.DB.Category

        ' Element types and category-less elements are skipped before any category lookup.
        If (TypeOf (my_Element) Is Autodesk.Revit.DB.ElementType) = False AndAlso Not my_Element.Category Is Nothing Then
            ' Doors is preset so that _right_cat is never Nothing, even when the code falls
            ' outside 1 to 3.
            _right_cat = RevitDocument.Settings.Categories(Autodesk.Revit.DB.BuiltInCategory.OST_Doors) 'wird von Türen und Fenstern benötigt!!!
            Select Case DoWiRo
                Case 1 'doors
                    _right_cat = RevitDocument.Settings.Categories(Autodesk.Revit.DB.BuiltInCategory.OST_Doors)
                Case 2 'windows
                    _right_cat = RevitDocument.Settings.Categories(Autodesk.Revit.DB.BuiltInCategory.OST_Windows)
                Case 3 'rooms
                    _right_cat = RevitDocument.Settings.Categories(Autodesk.Revit.DB.BuiltInCategory.OST_Rooms)
            End Select
            Dim _right_cat_name As String = _right_cat.Name

            ' Categories are matched by their names, not by their ids.
            If my_Element.Category.Name = _right_cat_name Then

                my_ES_Elements.Insert(my_Element)

            End If
        End If

        Return my_ES_Elements
    End Function

    Private Function myFUNCTION_ReNumber(ByVal RevitDocument As Autodesk.Revit.DB.Document, ByVal my_ES_Elements As Autodesk.Revit.DB.ElementSet, ByVal DoWiRo As Integer) As Integer

        Dim myBool As Boolean, Counter, NextNumber As Integer
        myBool = True
        ' Both arrays start empty with an upper bound of -1, so the loops below do nothing and 0
        ' is returned when no element qualifies.
        Dim myElementIds(-1) As Integer
        Dim myNumbers(-1) As Integer
        Dim my_Element As Autodesk.Revit.DB.Element
        Dim myString As String
        Dim ParameterObject As Autodesk.Revit.DB.Parameter
        Counter = 0
        NextNumber = 0

        For Each my_Element In my_ES_Elements
            ' Doors and windows read the parameter cast from the first constant, and rooms replace
            ' it with the second.
            ParameterObject = my_Element.Parameter(CType(-1001203, Autodesk.Revit.DB.BuiltInParameter)) 'Marke
            If DoWiRo = 3 Then
                ParameterObject = my_Element.Parameter(CType(-1006901, Autodesk.Revit.DB.BuiltInParameter)) 'Room Number
            End If
            If IsNothing(ParameterObject) = False And IsNumeric(ParameterObject.AsString) = True Then
                'we do not need those elements without an existing parameter number to renumber!
                Counter = Counter + 1
                ' ReDim Preserve grows each array by one slot per qualifying element and keeps the
                ' earlier entries.
                ReDim Preserve myElementIds(Counter - 1)
                ReDim Preserve myNumbers(Counter - 1)
                ' Index i of myElementIds holds an element id, and index i of myNumbers holds
                ' that element's number. Both arrays must be grown and sorted together.
                myElementIds(Counter - 1) = my_Element.Id.IntegerValue
                ' IsNumeric also accepts decimal strings, which CInt rounds to a whole number.
                myNumbers(Counter - 1) = CInt(ParameterObject.AsString)
            End If
        Next

        ' myNumbers are the sort keys and myElementIds is reordered with them, so each id stays
        ' paired with its number. Elements with equal numbers may come out in either order.
        Array.Sort(myNumbers, myElementIds)

        ' Only the smallest number is kept, and each slot then gets the next consecutive value.
        ' For example, 3, 5 and 9 become 3, 4 and 5, and duplicates 3, 3 become 3 and 4.
        For Counter = 0 To myElementIds.GetUpperBound(0)
            If Counter = 0 Then
                NextNumber = myNumbers(Counter)
            End If
            myNumbers(Counter) = NextNumber
            NextNumber = NextNumber + 1
        Next

        'initialize all of the remaining elements
        For Each my_Element In my_ES_Elements
            ' A linear scan finds the element's slot by integer id; elements without a numeric
            ' value never match and keep their values.
            For Counter = 0 To myElementIds.GetUpperBound(0)
                If myElementIds(Counter) = my_Element.Id.IntegerValue Then
                    myString = CStr(myNumbers(Counter))
                    ' The new number is written back as a string to the same parameter it was read
                    ' from.
                    If DoWiRo = 1 Or DoWiRo = 2 Then
                        my_Element.Parameter(CType(-1001203, Autodesk.Revit.DB.BuiltInParameter)).Set(myString)
                    End If
                    If DoWiRo = 3 Then
                        my_Element.Parameter(CType(-1006901, Autodesk.Revit.DB.BuiltInParameter)).Set(myString)
                    End If
                    ' Scanning stops at the first matching id.
                    Exit For
                End If
            Next
        Next

        ' This equals how many elements were given new numbers, 0 when none had a numeric value.
        Return myElementIds.GetUpperBound(0) + 1

    End Function

End Module
End Namespace
