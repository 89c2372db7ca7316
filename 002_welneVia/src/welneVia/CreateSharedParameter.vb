' Adds shared parameters to the active Revit project for door and window instances and for sheets,
' skipping any that already exist. Execute checks 16 parameter slots: slots 1–7 on doors, 8–14 on
' windows and 15–16 on sheets. It inspects the first element of each kind, then refuses to run if
' all slots exist or if a door slot and its matching window slot disagree.
' myFUNCTION_CreateSharedParameterFile then opens or creates the shared parameter file through
' myFUNCTION_OpenSharedParamFile, gets or creates definition groups and definitions, and binds
' each missing one as an instance parameter. The existence array built in Execute tells the
' creation step which slots to skip, so the slot numbering must agree in both places.
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.Attributes

Namespace welneVia
''' <summary>
''' Automatic transaction mode has Revit open and commit a transaction around Execute, which is why
''' the group, definition and binding changes below run without an explicit transaction.
''' </summary>
<Transaction(TransactionMode.Automatic)> _
<Journaling(JournalingMode.NoCommandData)> _
<Regeneration(RegenerationOption.Manual)> _
Public Class CreateSharedParameter
    Implements IExternalCommand
    ''' <summary>
    ''' Returns Failed with a resource message when a slot's category has no element, when all 16
    ''' parameters already exist, or when door and window slots disagree; otherwise creates the
    ''' missing parameters and reports success in a message box.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, _
                            ByRef message As String, _
                            ByVal elements As Autodesk.Revit.DB.ElementSet) _
                            As Autodesk.Revit.UI.Result Implements IExternalCommand.Execute

        ' Any unhandled runtime error in this method or in the helpers it calls lands at
        ' ErrorHandler, which shows a message box and returns Failed.
        On Error GoTo ErrorHandler

        Dim m_app As Autodesk.Revit.ApplicationServices.Application
        m_app = commandData.Application.Application

        Dim myActiveDocument As Autodesk.Revit.DB.Document
        myActiveDocument = commandData.Application.ActiveUIDocument.Document

        '-----------------------------------
        'Check LICENCE
        Select Case CheckKey(m_app)
            ' A CheckKey result below 99 ends the command as Succeeded without checking or
            ' creating anything, so no failure message is shown.
            Case < 99
                Return Autodesk.Revit.UI.Result.Succeeded
        End Select
        '-----------------------------------

        Dim CheckResult(16) As Boolean
        Dim i As Integer

        ' Slot i maps to a group and a position within it: 1–7 give group 1 with the same
        ' position, 8–14 give group 2 with i − 7, and 15–16 give group 3 with i − 14. For i = 15
        ' the first test sets group 2, position 8, and the second overrides it to group 3,
        ' position 1. CheckResult has indexes 0 to 16, and index 0 is never used.
        For i = 1 To 16

            Dim my_Group As Integer = 1
            Dim my_VariableID As Integer = i
            If i > 7 Then
                my_Group = 2
                my_VariableID = i - 7
            End If
            If i > 14 Then
                my_Group = 3
                my_VariableID = i - 7 - 7
            End If

            Dim my_ParameterName As String
            ' Groups 1 and 2 read the same seven names, so a door slot and the window slot seven
            ' higher look for the same parameter name.
            my_ParameterName = myFUNCTION_Read_ParameterName(my_Group, my_VariableID)

            Dim myCheck As Integer
            myCheck = myFUNCTION_CheckSharedParameter(commandData, my_Group, my_ParameterName)

            ' A result of 0 means no element of that slot's category was found. It stops the whole
            ' loop at the first such slot, for windows and sheets as well as doors, and returns
            ' the message at FExit.
            If myCheck = 0 Then
                GoTo FExit
            End If

            If myCheck = 1 Then
                CheckResult(i) = False
            End If

            If myCheck = 2 Then
                CheckResult(i) = True
            End If

        Next i

        ' Only when every slot already exists is there nothing to create; the command then fails
        ' with an "already exist" message instead of creating anything.
        If CheckResult(1) = True _
            And CheckResult(2) = True _
            And CheckResult(3) = True _
            And CheckResult(4) = True _
            And CheckResult(5) = True _
            And CheckResult(6) = True _
            And CheckResult(7) = True _
            And CheckResult(8) = True _
            And CheckResult(9) = True _
            And CheckResult(10) = True _
            And CheckResult(11) = True _
            And CheckResult(12) = True _
            And CheckResult(13) = True _
            And CheckResult(14) = True _
            And CheckResult(15) = True _
            And CheckResult(16) = True Then

            'Exist already
            message = myFUNCTION_GetResource("2010_SharedParametersExist")
            Return Autodesk.Revit.UI.Result.Failed
        End If

        ' Slot k and slot k + 7 name the same parameter, which is bound to doors and windows
        ' together, so both must exist or both be missing. A mixed state, such as slot 2 present
        ' and slot 9 absent, is refused; sheet slots 15 and 16 have no partner.
        If CheckResult(1) <> CheckResult(8) _
            Or CheckResult(2) <> CheckResult(9) _
            Or CheckResult(3) <> CheckResult(10) _
            Or CheckResult(4) <> CheckResult(11) _
            Or CheckResult(5) <> CheckResult(12) _
            Or CheckResult(6) <> CheckResult(13) _
            Or CheckResult(7) <> CheckResult(14) Then

            message = myFUNCTION_GetResource("2011_SharedParametersPair")
            Return Autodesk.Revit.UI.Result.Failed
        End If

        'Create Files and Parameters
        If myFUNCTION_CreateSharedParameterFile(commandData, CheckResult) <> 0 Then Return Autodesk.Revit.UI.Result.Failed
        ' Reached only when the creation helper returned 0. On -1 it has already shown its own
        ' message box, so the line above returns Failed without setting message.
        myFUNCTION_MsgBox("2022_SharedParametersCreated", MsgBoxStyle.Information)

        Return Autodesk.Revit.UI.Result.Succeeded

FExit:
        ' Shared by every slot whose category had no element, whatever group that slot belongs to.
        message = myFUNCTION_GetResource("2009_NoDoorInTheProject")
        Return Autodesk.Revit.UI.Result.Failed

ErrorHandler:
        Dim i_Err As Integer = Err.Number
        ' This one error number gets the message saying a second attempt should work; any other
        ' error shows its number and description.
        If i_Err = -2147467261 Then
            MsgBox("Unable to create shared parameters. Please try again." & vbCrLf & vbCrLf & "This is a known issue, second try should work.")
        Else
            MsgBox("Unable to create shared parameters. Please try again." & _
                   vbCrLf & vbCrLf & _
                   "Error: " & Err.Number & " - " & Err.Description)
        End If


        ' Returning Failed makes Revit roll back the automatic transaction, undoing project
        ' changes such as bindings made before the error.
        Return Autodesk.Revit.UI.Result.Failed

    End Function
    '---------------------------------
    'GENERAL
    '---------------------------------
    Private Function myFUNCTION_Read_ParameterName(ByVal Group As Integer, _
                                                   ByVal i As Integer) As String
        '---------------------------------
        'Function  : myFUNCTION_Read_ParameterName
        'Purpose   : Read Parameter Name
        'Return    : myFUNCTION_Read_ParameterName  
        '---------------------------------
        'History   : 2011.02.23 created
        '---------------------------------

        myFUNCTION_Read_ParameterName = my_Parameter101Name

        ' Positions outside 1–7 for groups 1 and 2, outside 1–2 for group 3, or any other group
        ' keep the default of my_Parameter101Name set above.
        Select Case Group
            Case 1, 2
                Select Case i
                    Case 1 : myFUNCTION_Read_ParameterName = my_Parameter101Name
                    Case 2 : myFUNCTION_Read_ParameterName = my_Parameter102Name
                    Case 3 : myFUNCTION_Read_ParameterName = my_Parameter103Name
                    Case 4 : myFUNCTION_Read_ParameterName = my_Parameter104Name
                    Case 5 : myFUNCTION_Read_ParameterName = my_Parameter105Name
                    Case 6 : myFUNCTION_Read_ParameterName = my_Parameter106Name
                    Case 7 : myFUNCTION_Read_ParameterName = my_Parameter107Name
                End Select
            Case 3
                Select Case i
                    Case 1 : myFUNCTION_Read_ParameterName = my_Parameter301Name
                    Case 2 : myFUNCTION_Read_ParameterName = my_Parameter302Name
                End Select
        End Select

    End Function
    '---------------------------------
    Private Function myFUNCTION_Read_ParameterType(ByVal Group As Integer, _
                                                   ByVal i As Integer) As Integer
        '---------------------------------
        'Function  : myFUNCTION_Read_ParameterType
        'Purpose   : Read Parameter Type
        'Return    : myFUNCTION_Read_ParameterType  
        '---------------------------------
        'History   : 2011.02.23 created
        '---------------------------------

        myFUNCTION_Read_ParameterType = 1

        ' Uses the same lookup and fallback pattern as the name function, with 1 as the default
        ' here. The result selects the definition type in myFUNCTION_CreateSharedParameterFile,
        ' where 1 means integer and 2 means text.
        Select Case Group
            Case 1, 2
                Select Case i
                    Case 1 : myFUNCTION_Read_ParameterType = my_Parameter101Type	'"RT_Reversed"
                    Case 2 : myFUNCTION_Read_ParameterType = my_Parameter102Type	'"RT_RoomA_Id"
                    Case 3 : myFUNCTION_Read_ParameterType = my_Parameter103Type	'"RT_RoomA_Number"
                    Case 4 : myFUNCTION_Read_ParameterType = my_Parameter104Type	'"RT_RoomA_Name"
                    Case 5 : myFUNCTION_Read_ParameterType = my_Parameter105Type	'"RT_RoomB_Id"
                    Case 6 : myFUNCTION_Read_ParameterType = my_Parameter106Type	'"RT_RoomB_Number"
                    Case 7 : myFUNCTION_Read_ParameterType = my_Parameter107Type	'"RT_RoomB_Name"
                End Select
            Case 3
                Select Case i
                    Case 1 : myFUNCTION_Read_ParameterType = my_Parameter301Type	'"RT_CurrentRevision"
                    Case 2 : myFUNCTION_Read_ParameterType = my_Parameter302Type	'"RT_CurrentRevisionDescription"
                End Select
        End Select

    End Function
    '---------------------------------
    Private Function myFUNCTION_CheckSharedParameter(ByVal CommandData As Autodesk.Revit.UI.ExternalCommandData, _
                                                     ByVal my_Group As Integer, _
                                                     ByVal my_ParameterName As String) As Integer
        '---------------------------------
        'Function  : myFUNCTION_CheckSharedParameter
        'Purpose   : Check/Read Shared Parameter of the document
        'Return    : myFUNCTION_CheckSharedParameter
        '                 0 No element of the category
        '                 1 Not exist
        '                 2 Exist
        '---------------------------------
        'History   : 2011.02.23 created
        '---------------------------------

        myFUNCTION_CheckSharedParameter = 0

        Dim my_Document As Autodesk.Revit.DB.Document
        my_Document = CommandData.Application.ActiveUIDocument.Document

        ' The filter is inverted with True, so the collector yields elements that are not types,
        ' that is, placed instances and views such as sheets.
        Dim my_Filter As New Autodesk.Revit.DB.ElementIsElementTypeFilter(True)
        Dim my_Collector As New FilteredElementCollector(my_Document)
        my_Collector.WherePasses(my_Filter)
        Dim my_iterator As System.Collections.IEnumerator = my_Collector.GetElementIterator
        Dim my_Checksrc As Boolean = False

        Dim FilterCategory_Door As Category = my_Document.Settings.Categories(BuiltInCategory.OST_Doors)
        Dim FilterCategory_Window As Category = my_Document.Settings.Categories(BuiltInCategory.OST_Windows)

        ' The loop stops at the first element of the group's category: doors for group 1, windows
        ' for group 2, sheet views for group 3. Only that one element is inspected, so its
        ' parameters alone decide between 1 and 2 for the whole category.
        While my_iterator.MoveNext
            Dim e As Autodesk.Revit.DB.Element
            e = CType(my_iterator.Current, Autodesk.Revit.DB.Element)
            If Not TypeOf e Is ElementType _
                AndAlso Not e.Category Is Nothing Then

                Select Case my_Group
                    Case 1
                        If e.Category.Id.Equals(FilterCategory_Door.Id) Then
                            my_Checksrc = True
                            'Check parameter
                            If e.ParametersMap.Contains(my_ParameterName) = True Then
                                myFUNCTION_CheckSharedParameter = 2
                                Exit Function
                            End If
                            ' Leaving by FExit with my_Checksrc set turns the result into 1,
                            ' meaning the category has elements but this name is not among the
                            ' inspected element's parameters.
                            GoTo FExit
                        End If
                    Case 2
                        If e.Category.Id.Equals(FilterCategory_Window.Id) Then
                            my_Checksrc = True
                            'Check parameter
                            If e.ParametersMap.Contains(my_ParameterName) = True Then
                                myFUNCTION_CheckSharedParameter = 2
                                Exit Function
                            End If
                            GoTo FExit
                        End If
                    Case 3
                        If TypeOf e Is View Then
                            Dim my_view As View = CType(e, View)
                            ' Only views of type DrawingSheet count for group 3; every other view
                            ' is passed over.
                            If my_view.ViewType = ViewType.DrawingSheet Then
                                my_Checksrc = True
                                'Check parameter
                                If e.ParametersMap.Contains(my_ParameterName) = True Then
                                    myFUNCTION_CheckSharedParameter = 2
                                    Exit Function
                                End If
                                GoTo FExit
                            End If
                        End If
                End Select
            End If
        End While

' Reached after the loop ends or by a GoTo; if no element of the category was seen, the default 0
' set at the top is returned.
FExit:
        ' End of the function - Check if any element of the category is existing in the project
        If my_Checksrc = True Then
            myFUNCTION_CheckSharedParameter = 1
        End If

    End Function
    '---------------------------------
    Private Function myFUNCTION_CreateSharedParameterFile(ByVal CommandData As Autodesk.Revit.UI.ExternalCommandData, _
                                                          ByVal ParameterExist() As Boolean) As Integer
        '---------------------------------
        'Function  : myFUNCTION_CreateSharedParameterFile
        'Purpose   : Create the shared parameters
        'Return    : myFUNCTION_CreateSharedParameterFile
        '---------------------------------
        'History   : 2011.02.23 created as Create_Shared_Parameters_All
        '---------------------------------

        Dim my_Application As Autodesk.Revit.ApplicationServices.Application
        my_Application = CommandData.Application.Application
        Dim Document As Autodesk.Revit.DB.Document
        Document = CommandData.Application.ActiveUIDocument.Document

        ' Returns 0 once every missing slot has a definition bound, or -1 after showing a message
        ' box at the first failure.
        Dim DefFile_myProject As DefinitionFile
        DefFile_myProject = myFUNCTION_OpenSharedParamFile(CommandData)

        If DefFile_myProject Is Nothing Then
            MsgBox("Shared Parameter - Unable to open shared parameters file!")
            Return -1
        End If

        Dim DefGroup_Name As String
        Dim DefGroup_VariableId_Max As Integer

        Dim my_Group As Integer

        ' Groups 1 and 2 both use my_Group1Name and my_Parameter1ALL, so the window pass reuses
        ' the definition group, and the definitions in it, that the door pass found or created.
        For my_Group = 1 To 3
            DefGroup_Name = my_Group1Name
            DefGroup_VariableId_Max = my_Parameter1ALL
            Select Case my_Group
                Case 2
                    DefGroup_Name = my_Group1Name
                    DefGroup_VariableId_Max = my_Parameter1ALL
                Case 3
                    DefGroup_Name = my_Group3Name
                    DefGroup_VariableId_Max = my_Parameter3ALL
            End Select

            Dim myGroup As DefinitionGroup
            ' An existing group of that name in the file is reused; a new group is created only
            ' when none is found.
            myGroup = DefFile_myProject.Groups.Item(DefGroup_Name)
            If myGroup Is Nothing Then
                myGroup = DefFile_myProject.Groups.Create(DefGroup_Name)
            End If

            If myGroup Is Nothing Then
                MsgBox("Shared Parameter - Unable to create parameter group!")
                Return -1
            End If

            'Create Parameters
            Dim myDefinition As Autodesk.Revit.DB.Definition
            Dim myBinding As Autodesk.Revit.DB.Binding

            Dim myCategory_Door As Category
            Dim myCategory_Window As Category
            Dim myCategory_Sheet As Category
            Dim myCategory_Set As CategorySet

            Dim myVariableID As Integer
            Dim VariableId As Integer = 1

            For VariableId = 1 To DefGroup_VariableId_Max
                Dim my_ParameterName As String
                Dim my_ParameterType As Integer

                ' The offsets 0, 7 and 14 turn the position within a group back into the slot
                ' index Execute used, so the existence test reads the right CheckResult entry. For
                ' example, group 3, position 2 gives slot 16.
                myVariableID = VariableId
                If my_Group = 2 Then myVariableID = VariableId + 7
                If my_Group = 3 Then myVariableID = VariableId + 7 + 7

                'Skip existing parameters
                If ParameterExist(myVariableID) = True Then GoTo SkipParameter

                my_ParameterName = myFUNCTION_Read_ParameterName(my_Group, VariableId)
                my_ParameterType = myFUNCTION_Read_ParameterType(my_Group, VariableId)

                ' A definition already in the file under this name is reused, so a file that
                ' already holds the parameter only gets it bound, not created again.
                myDefinition = myGroup.Definitions.Item(my_ParameterName)
                If myDefinition Is Nothing Then
                    ' A type other than 1 or 2 creates nothing and leaves myDefinition as Nothing,
                    ' which the next check turns into a -1 return.
                    Select Case my_ParameterType
                        Case 1 'Integer
                            myDefinition = myGroup.Definitions.Create(my_ParameterName, Autodesk.Revit.DB.ParameterType.[Integer])
                        Case 2 'Text
                            myDefinition = myGroup.Definitions.Create(my_ParameterName, Autodesk.Revit.DB.ParameterType.Text)
                    End Select
                End If

                If myDefinition Is Nothing Then
                    MsgBox("Shared Parameter - Unable to create parameter definition! /" & VariableId & "/")
                    Return -1
                End If

                'Add Categories
                myCategory_Door = Document.Settings.Categories.Item(BuiltInCategory.OST_Doors)
                myCategory_Window = Document.Settings.Categories.Item(BuiltInCategory.OST_Windows)
                myCategory_Sheet = Document.Settings.Categories.Item(BuiltInCategory.OST_Sheets)
                myCategory_Set = my_Application.Create.NewCategorySet

                ' Group 1 and group 2 definitions are each bound to doors and windows together, so
                ' either pass gives both categories the parameter; group 3 binds to sheets only.
                Select Case my_Group
                    Case 1, 2
                        myCategory_Set.Insert(myCategory_Door)
                        myCategory_Set.Insert(myCategory_Window)
                    Case 3
                        myCategory_Set.Insert(myCategory_Sheet)
                End Select
                ' An instance binding puts the parameter on each placed element of the categories
                ' rather than on their types.
                myBinding = my_Application.Create.NewInstanceBinding(myCategory_Set)

                'Bind parameters
                On Error GoTo 0
                ' Resume Next holds for the Insert alone: an error there is reported and the
                ' function returns -1. The handler is switched off again after it, so a failing
                ' statement in a later definition or binding reaches the handler in Execute.
                On Error Resume Next
                Document.ParameterBindings.Insert(myDefinition, myBinding)
                If Err.Number <> 0 Then
                    MsgBox("Unable to create shared parameters. Please try again." & vbCrLf & vbCrLf & _
                    "Sequence : " & VariableId & vbCrLf & _
                    "Parameter: " & my_ParameterName)
                    Return -1
                End If
                On Error GoTo 0

SkipParameter:
            Next VariableId

        Next my_Group

        ' The function's own return variable is never assigned, so on this path it still holds
        ' Integer's default 0, which Execute takes as success.
        Return myFUNCTION_CreateSharedParameterFile

    End Function
    '---------------------------------

    Private Function myFUNCTION_OpenSharedParamFile(ByVal CommandData As Autodesk.Revit.UI.ExternalCommandData) As Autodesk.Revit.DB.DefinitionFile
        '---------------------------------
        'Function  : myFUNCTION_OpenSharedParamFile
        'Purpose   : Open the Shared File
        '            If there is no shared file created, we will create it first
        'Return    : myFUNCTION_OpenSharedParamFile as DefinitionFile
        '---------------------------------
        'History   : 2010.XX.XX created
        '---------------------------------

        myFUNCTION_OpenSharedParamFile = Nothing

        Dim Application As Autodesk.Revit.ApplicationServices.Application
        Application = CommandData.Application.Application

        Dim myFile As Autodesk.Revit.DB.DefinitionFile
        ' A configured file that opens is returned as it is. A missing setting, or a file whose
        ' open returns Nothing, falls through to creating the default file.
        If Application.SharedParametersFilename Is Nothing Then
            'Do nothing .. We will create the file a little bit later
        Else
            myFile = Application.OpenSharedParameterFile()
            If Not myFile Is Nothing Then
                myFUNCTION_OpenSharedParamFile = myFile
                Exit Function
            End If
        End If

        'This part will create the default shared parameters file
        Dim myStream As System.IO.StreamWriter
        ' The path is relative to the process working directory; StreamWriter appends, so a file
        ' already there keeps its definitions. This also runs when a configured file exists but
        ' cannot be opened.
        myStream = New System.IO.StreamWriter("..\welneVia_SharedParameters.txt", True)
        myStream.Close()
        ' Pointing the application at the new file makes the following OpenSharedParameterFile
        ' call read it.
        Application.SharedParametersFilename = "..\welneVia_SharedParameters.txt"
        On Error GoTo 0
        ' With errors ignored, a failed open leaves the Nothing set at the top as the result,
        ' which myFUNCTION_CreateSharedParameterFile reports with its own message box.
        On Error Resume Next
        myFUNCTION_OpenSharedParamFile = Application.OpenSharedParameterFile()

    End Function
    '---------------------------------

End Class
End Namespace
