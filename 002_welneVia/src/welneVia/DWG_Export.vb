' Exports Revit views and sheets to DWG, writing one file per chosen view and optionally printing
' each view to a file as well. Execute reads three settings blocks through
' xml_Settings.xmlRead_Parameter (nodes 6, 8 and 7) and turns them into DWGExportOptions. When
' enabled, DWG_Export_FORM then lets the user override the page source, target folder and printer.
' The document's views are collected, narrowed by a page-source code, and each one is exported
' under a name built by myFUNCTION_xmlParameterNameValue, which relies on the two helpers below
' it. aaa_Modules.CheckKey gates the start and is checked again every tenth view, and any runtime
' error jumps to the bugFix label.
Imports Autodesk.Revit.ApplicationServices
Imports Autodesk.Revit.Attributes
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.UI.Events

Namespace welneVia

''' <summary>
''' Automatic transaction mode makes Revit wrap Execute in its own transaction, so the code below
''' opens none itself.
''' </summary>
<Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Manual), Journaling(JournalingMode.UsingCommandData)> _
Public Class DWG_Export
    Implements IExternalCommand

    ''' <summary>
    ''' Returns Succeeded after a finished export or a cancelled dialog, and Failed when the key
    ''' check is below 99, when it drops below 99 during the loop, or after any error handled at
    ''' bugFix.
    ''' </summary>
    Public Function Execute(ByVal commandData As ExternalCommandData, ByRef message As String, ByVal elements As ElementSet) As Result Implements IExternalCommand.Execute
        ' Get application and document objects
        On Error GoTo bugFix

        'get the settings from xml-file
        Dim xml_Array As Array = xml_Settings.xmlRead_Parameter(my_Debug:=False, internal_xml_node:=6)
        Dim xml_Parameters_Bool As Boolean = False
        ' Values are read as (field, 1), so an upper bound above 0 on the second dimension is
        ' taken to mean that column 1 exists and the XML values replace the built-in defaults.
        Dim xml_numberOfData As Integer = UBound(xml_Array, 2)
        If xml_numberOfData > 0 Then xml_Parameters_Bool = True

        'get the settings for Bipslfile
        Dim xml_Array_Bips As Array = xml_Settings.xmlRead_Parameter(my_Debug:=False, internal_xml_node:=8)
        Dim xml_Parameters_Bool_Bips As Boolean = False
        Dim xml_numberOfData_Bips As Integer = UBound(xml_Array_Bips, 2)
        If xml_numberOfData_Bips > 0 Then xml_Parameters_Bool_Bips = True

        'get the settings for PublishsetFile
        Dim xml_Array_Pcp As Array = xml_Settings.xmlRead_Parameter(my_Debug:=False, internal_xml_node:=7)
        Dim xml_Parameters_Bool_Pcp As Boolean = False
        Dim xml_numberOfData_Pcp As Integer = UBound(xml_Array_Pcp, 2)
        If xml_numberOfData_Pcp > 0 Then xml_Parameters_Bool_Pcp = True

        'do the rest
        Dim t_application As Autodesk.Revit.ApplicationServices.Application = commandData.Application.Application
        Dim t_document As Document = commandData.Application.ActiveUIDocument.Document

        Dim myDirectory As String

        ' A result of 99 or more is required to run; any lower value falls through to the final
        ' Return Result.Failed without a message.
        Dim myMsgKey As Integer = aaa_Modules.CheckKey(t_application) 'check key

        If myMsgKey >= 99 Then
            'standards settings
            Dim mySettings_NewFormSettings As String = "1"
            Dim mySettings_OverrideFolder As String = "C:\welneVia_DWGexport"
            Dim mySettings_Version As String = "DWG_2007"
            Dim mySettings_PageSource_2 As String = "4"
            Dim mySettings_CreateBackup_2 As String = "1"
            Dim mySettings_KeepBips_2 As String = "1"

            'get settings from xml
            If xml_Parameters_Bool = True Then
                ' Field order in node 6 is fixed: form flag, folder, DWG version, page-source
                ' code, version override flag, and keep-.pcp flag.
                mySettings_NewFormSettings = xml_Array(1, 1)
                mySettings_OverrideFolder = xml_Array(2, 1)
                mySettings_Version = xml_Array(3, 1)
                mySettings_PageSource_2 = xml_Array(4, 1)
                mySettings_CreateBackup_2 = xml_Array(5, 1)
                mySettings_KeepBips_2 = xml_Array(6, 1)
            End If

            'options
            Dim DWGOption As DWGExportOptions = New DWGExportOptions
            ' R2007 is the fallback, so any version text other than the two exact strings below
            ' stays R2007.
            DWGOption.FileVersion = ACADVersion.R2007
            If mySettings_Version = "DWG_2004" Then DWGOption.FileVersion = ACADVersion.R2004
            If mySettings_Version = "DWG_2000" Then DWGOption.FileVersion = ACADVersion.R2000
            DWGOption.MergedViews = True
            ' This check runs after the version choice, so a value of "0" resets the version to
            ' Default whatever the version setting says.
            If mySettings_CreateBackup_2 = "0" Then DWGOption.FileVersion = ACADVersion.Default


            'get settings from xml-pcp-file
            Dim mySettings_PropOverrides As String = "1"
            Dim mySettings_LineScaling As String = "3"
            Dim mySettings_SharedCoords As String = "1"
            Dim mySettings_TargetUnit As String = "5"
            Dim mySettings_ExportOfSolids As String = "1"
            Dim mySettings_ExportingAreas As String = "0"
            Dim mySettings_LayerMapping As String = "ISO13567"
            If xml_Parameters_Bool_Pcp = True Then
                ' Node 7 fields map by position: property overrides, line scaling, shared
                ' coordinates, target unit, solids, areas, then the layer-mapping name.
                mySettings_PropOverrides = xml_Array_Pcp(1, 1)
                mySettings_LineScaling = xml_Array_Pcp(2, 1)
                mySettings_SharedCoords = xml_Array_Pcp(3, 1)
                mySettings_TargetUnit = xml_Array_Pcp(4, 1)
                mySettings_ExportOfSolids = xml_Array_Pcp(5, 1)
                mySettings_ExportingAreas = xml_Array_Pcp(6, 1)
                mySettings_LayerMapping = xml_Array_Pcp(7, 1)
            End If

            'configure props for options
            DWGOption.PropOverrides = PropOverrideMode.ByEntity
            If mySettings_PropOverrides = "2" Then DWGOption.PropOverrides = PropOverrideMode.ByLayer
            If mySettings_PropOverrides = "3" Then DWGOption.PropOverrides = PropOverrideMode.NewLayer
            DWGOption.LineScaling = LineScaling.PaperSpace
            If mySettings_LineScaling = "1" Then DWGOption.LineScaling = LineScaling.ModelSpace
            If mySettings_LineScaling = "2" Then DWGOption.LineScaling = LineScaling.ViewScale
            DWGOption.SharedCoords = False
            If mySettings_SharedCoords = "2" Then DWGOption.SharedCoords = True
            DWGOption.TargetUnit = ExportUnit.Meter
            If mySettings_TargetUnit = "1" Then DWGOption.TargetUnit = ExportUnit.Centimeter
            If mySettings_TargetUnit = "2" Then DWGOption.TargetUnit = ExportUnit.Millimeter
            If mySettings_TargetUnit = "3" Then DWGOption.TargetUnit = ExportUnit.Foot
            If mySettings_TargetUnit = "4" Then DWGOption.TargetUnit = ExportUnit.Inch
            DWGOption.ExportOfSolids = SolidGeometry.Polymesh
            If mySettings_ExportOfSolids = "2" Then DWGOption.ExportOfSolids = SolidGeometry.ACIS
            DWGOption.ExportingAreas = False
            If mySettings_ExportingAreas = "1" Then DWGOption.ExportingAreas = True
            DWGOption.LayerMapping = mySettings_LayerMapping


            'Standards settings
            Dim isPrint As Boolean = False
            Dim printIndex As Integer = 0

            ' Get the list of Installed Printers
            Dim printerSet As System.Drawing.Printing.PrinterSettings.StringCollection = System.Drawing.Printing.PrinterSettings.InstalledPrinters
            If printerSet.Count < 1 Then
                isPrint = False
            End If

            'set the index for pinter
            Dim myCounter As Integer
            For myCounter = 0 To printerSet.Count - 1
            Next

            'get date and time 
            Dim myDateAndTime As Date = Now

            Dim mySettings_Viewset As New Autodesk.Revit.DB.ViewSet
            Dim mySettings_Sheetset As New Autodesk.Revit.DB.ViewSet

            'get user settings
            If mySettings_NewFormSettings = "1" Then
                Dim myForm As DWG_Export_FORM = New DWG_Export_FORM
                With myForm
                    .SetFormValue(commandData, mySettings_PageSource_2, mySettings_OverrideFolder, printerSet)
                    .ShowDialog()
                End With
                ' Closing the dialog other than with OK ends the command as Succeeded with nothing
                ' exported.
                If myForm.DialogResult <> System.Windows.Forms.DialogResult.OK Then
                    Return Result.Succeeded
                End If
                ' The radio buttons set the page-source code 1 to 5. Only choice 5 takes the two
                ' view sets the form exposes, and these are used later only for that code.
                If myForm.RadioButton_1.Checked = True Then mySettings_PageSource_2 = "1"
                If myForm.RadioButton_2.Checked = True Then mySettings_PageSource_2 = "2"
                If myForm.RadioButton_3.Checked = True Then mySettings_PageSource_2 = "3"
                If myForm.RadioButton_4.Checked = True Then mySettings_PageSource_2 = "4"
                If myForm.RadioButton_5.Checked = True Then
                    mySettings_PageSource_2 = "5"
                    mySettings_Viewset = myForm.P_my_CheckedViewSET
                    mySettings_Sheetset = myForm.P_my_CheckedSheetSET
                End If
                mySettings_OverrideFolder = myForm.TextBox_Folder.Text
                isPrint = myForm.CheckBox_Printer.Checked
                ' The combo box's selected index is used directly as an index into printerSet at
                ' print time.
                If isPrint = True Then printIndex = myForm.ComboBox_Printer.SelectedIndex
            End If

            'EXPORT START----------------------------------------------------------------------------------------------------
            'Check directory; if it doesn't exist, create it
            myDirectory = mySettings_OverrideFolder
            ' If MkDir raises error 75, the bugFix handler resumes at the next line, so the export
            ' continues.
            If Dir(myDirectory) = "" Then MkDir(myDirectory)

            'get all views from the project
            'get sheets
            'sort out the views
            Dim myFilter As New ElementIsElementTypeFilter(True)
            Dim myFilteredElements As New FilteredElementCollector(t_document)
            myFilteredElements.WherePasses(myFilter)
            Dim myIterator As IEnumerator = myFilteredElements.GetElementIterator
            Dim viewset_ToBePrinted As New ViewSet
            Dim viewset_Sheets As New ViewSet
            myIterator.Reset()
            Do While myIterator.MoveNext
                Dim el As Autodesk.Revit.DB.Element = myIterator.Current
                If TypeOf el Is Autodesk.Revit.DB.View Then
                    Dim myView As Autodesk.Revit.DB.View = el
                    ' Sheets go into viewset_Sheets whether or not they can be printed;
                    ' other views are kept only if CanBePrinted is true.
                    If myView.ViewType = Autodesk.Revit.DB.ViewType.DrawingSheet Then
                        viewset_Sheets.Insert(myView)
                    Else
                        If myView.CanBePrinted = True Then
                            viewset_ToBePrinted.Insert(myView)
                        End If
                    End If
                End If
            Loop

            'start to export views
            'go through views and print THEM if the setting is Views
            'do it for views and sheets if the setting is Views And Sheets
            'do it for sheets if the setting is Sheets
            'views are left out if the setting is Views To Export
            'second filter for views because of users choise in form
            'get the correct viewset
            'second filter for settings
            Dim myVS As New ViewSet
            ' Codes: 1 active view, 2 printable views plus sheets, 3 printable views only, 4
            ' sheets only, 5 sets chosen in the form. Anything else is reported and treated as 4.
            If mySettings_PageSource_2 = "1" Or _
                mySettings_PageSource_2 = "2" Or _
                mySettings_PageSource_2 = "3" Or _
                mySettings_PageSource_2 = "4" Or _
                mySettings_PageSource_2 = "5" _
                Then
            Else
                MsgBox("The parameter value of <ViewSheetToExport> in the welneVia setting XML file is wrong!" & vbNewLine & _
                       "ViewSheetToExport: " & mySettings_PageSource_2 & _
                       vbNewLine & vbNewLine & _
                       "All sheets will be exported.")
                mySettings_PageSource_2 = "4"
            End If
            'add active view if choice
            If mySettings_PageSource_2 = "1" Then
                myVS.Insert(t_document.ActiveView)
            End If
            'add views if choice
            If mySettings_PageSource_2 = "2" Or mySettings_PageSource_2 = "3" Then
                For Each mView As Autodesk.Revit.DB.View In viewset_ToBePrinted
                    myVS.Insert(mView)
                Next
            End If
            'add sheets if choice
            If mySettings_PageSource_2 = "2" Or mySettings_PageSource_2 = "4" Then
                For Each mView As Autodesk.Revit.DB.View In viewset_Sheets
                    myVS.Insert(mView)
                Next
            End If
            'add viewset or sheetset if choice
            If mySettings_PageSource_2 = "5" Then
                ' If both chosen sets are empty, code 5 falls back to all sheets rather than
                ' exporting nothing.
                If mySettings_Viewset.Size + mySettings_Sheetset.Size > 0 Then
                    For Each mView As Autodesk.Revit.DB.View In mySettings_Viewset
                        myVS.Insert(mView)
                    Next
                    For Each mView As Autodesk.Revit.DB.View In mySettings_Sheetset
                        myVS.Insert(mView)
                    Next
                Else
                    For Each mView As Autodesk.Revit.DB.View In viewset_Sheets
                        myVS.Insert(mView)
                    Next
                End If
            End If

            'NOW BEGIN WITH CREATING THE FILES
            Dim t_currentElVS As New Autodesk.Revit.DB.ViewSet
            Dim t_IdList As New List(Of Autodesk.Revit.DB.ElementId)
            Dim t_name As String = "NoNameDefined"
            Dim Number As Integer = 0
            ' Each pass exports a single view. Number counts the views visited and is the total
            ' shown in the final message.
            For Each mView As Autodesk.Revit.DB.View In myVS
                Number = Number + 1
                ' Every tenth view the key is checked again, and a failure stops the loop with
                ' Failed, leaving files already written in place.
                If (Number Mod 10) = 0 Then
                    If aaa_Modules.CheckKey(t_application) < 99 Then
                        Return Result.Failed
                    End If
                End If

                'Process view here
                Dim t_el As Element = mView
                t_currentElVS.Clear()
                t_currentElVS.Insert(t_el)

                t_IdList.Clear()
                ' The list holds only the current view's id, so each Export call writes exactly
                ' one DWG for that view.
                t_IdList.Add(mView.Id)

                'get the filename
                If xml_Parameters_Bool_Bips = True Then
                    'get the parameter name for revTiTle
                    t_name = myFUNCTION_xmlParameterNameValue(my_Type:=1, xml_Parameters:=xml_Array_Bips, my_ElementVS:=t_el, my_DateSelected:=myDateAndTime)
                End If

                Dim newBipsFilename As String
                Dim filename_OK As Boolean = False
                Dim newFilename As String = "tTt"
                newBipsFilename = myDirectory & "\" & t_name & ".dwg"
                ' On a clash, suffixes " (1)", " (2)" and so on are tried until a free name is
                ' found. For example, with "A101.dwg" present and "A101 (1).dwg" absent, the file
                ' becomes "A101 (1)".
                If Dir(newBipsFilename) <> "" Then
                    For myC = 1 To 999999
                        newFilename = t_name & " (" & myC & ")"
                        newBipsFilename = myDirectory & "\" & newFilename & ".dwg"
                        If Dir(newBipsFilename) = "" Then
                            Exit For
                        End If
                    Next
                    t_name = newFilename
                End If

                t_document.Export(myDirectory, t_name, t_IdList, DWGOption)


                'delete pcp-file if not needed
                If mySettings_KeepBips_2 = "0" Then
                    Dim newPcpFile As String = myDirectory & "\" & t_name & ".pcp"
                    My.Computer.FileSystem.DeleteFile(newPcpFile)
                End If


                'pinting is possible
                'printing is not possible for sheets > set print to file true and filter only for views
                If isPrint = True Then
                    Dim myPrintManager As PrintManager = t_document.PrintManager
                    Dim newFile_Plt As String = myDirectory & "\" & t_name & ".plt"
                    Dim newFile_Prn As String = myDirectory & "\" & t_name & ".prn"

                    'delete target-file if one exists
                    If My.Computer.FileSystem.FileExists(newFile_Prn) = True Then
                        My.Computer.FileSystem.DeleteFile(newFile_Prn)
                    End If
                    If My.Computer.FileSystem.FileExists(newFile_Plt) = True Then
                        My.Computer.FileSystem.DeleteFile(newFile_Plt)
                    End If
                    ' Output goes to a .prn file through the printer picked by index, and it is
                    ' then renamed in place to .plt. RenameFile takes only the new file name, not
                    ' a path.
                    myPrintManager.PrintToFile = True
                    myPrintManager.PrintToFileName = newFile_Prn
                    myPrintManager.SelectNewPrintDriver(printerSet.Item(printIndex))
                    myPrintManager.SubmitPrint(mView)
                    If My.Computer.FileSystem.FileExists(newFile_Prn) = True Then
                        My.Computer.FileSystem.RenameFile(newFile_Prn, t_name & ".plt")
                    End If

                End If

            Next

            MsgBox("welneVia exported " & Number & " DWG files to" & vbNewLine & vbNewLine & _
            "<" & myDirectory & ">", MsgBoxStyle.Information)
            Return Result.Succeeded

        End If

        Return Result.Failed

' Error 52 and error 70 show folder messages. Error 75 resumes after the failing statement. Every
' other error shows its number and description, and all paths except 75 return Failed.
bugFix:
        Select Case Err.Number
            Case 52
                MsgBox("Unable to create DWG export folder. Path is not specified or is empty." & vbNewLine & vbNewLine & "Folder: " & myDirectory)
            Case 70
                MsgBox("Unable to create DWG export folder. Permission denied." & vbNewLine & vbNewLine & "Folder: " & myDirectory)
            Case 75
                Resume Next
            Case Else
                MsgBox("Unable to export DWGs. Please report this error." & vbNewLine & vbNewLine & "Error: " & Err.Number & " - " & Err.Description & vbNewLine)
        End Select
        Return Result.Failed
    End Function

    ''' <summary>
    ''' Builds a name by going through each row of the node 8 array in order, where column 1 is a
    ''' parameter name or date placeholder, column 2 a prefix and column 3 a suffix. For each row it
    ''' looks up the element's parameter, replaces placeholders with dates, appends prefix + value +
    ''' suffix, and strips characters that are invalid for my_Type. With rows ("Sheet Number", "",
    ''' "_") and ("%dd%", "", ""), sheet A101 gives "A101_" plus the two-digit day.
    ''' </summary>
    Private Function myFUNCTION_xmlParameterNameValue(ByVal my_Type As Integer, _
                                                ByVal xml_Parameters As Array, _
                                                ByVal my_ElementVS As Autodesk.Revit.DB.Element, _
                                                ByVal my_DateSelected As Date) As String
        Dim myFirstPara_xPx As String = "xXx"
        Dim myBool_found As Boolean = False
        Dim myParaValue As String = ""
        Dim myParaValue_test As String = ""
        Dim xml_numberOfData As Integer = UBound(xml_Parameters, 2)
        For myPara = 1 To xml_numberOfData
            Dim xml_ParaName As String = xml_Parameters(1, myPara)
            Dim xml_Pre As String = xml_Parameters(2, myPara)
            Dim xml_Post As String = xml_Parameters(3, myPara)

            'get value of the parameter of the current element
            myFirstPara_xPx = ""
            ' The first parameter whose definition name matches is used, and the GoTo leaves the
            ' search at once. A match with ElementId storage fits no case, so the search goes on.
            ' With no match the value stays empty.
            For Each myParameter As Autodesk.Revit.DB.Parameter In my_ElementVS.Parameters
                If myParameter.Definition.Name = xml_ParaName Then
                    Select Case myParameter.StorageType
                        Case Autodesk.Revit.DB.StorageType.String
                            myFirstPara_xPx = myParameter.AsString
                            GoTo Continue_Replacement_First
                        Case Autodesk.Revit.DB.StorageType.Integer
                            myFirstPara_xPx = myParameter.AsInteger
                            GoTo Continue_Replacement_First
                        Case Autodesk.Revit.DB.StorageType.Double
                            ' Integer and Double values become text by implicit conversion, so
                            ' Double formatting follows the current culture.
                            myFirstPara_xPx = myParameter.AsDouble
                            GoTo Continue_Replacement_First
                        Case Autodesk.Revit.DB.StorageType.None
                            myFirstPara_xPx = myParameter.AsValueString
                            GoTo Continue_Replacement_First
                    End Select
                End If
            Next

Continue_Replacement_First:
            myFirstPara_xPx = myFUNCTION_ReplaceConstants(xml_ParaName, myFirstPara_xPx, my_DateSelected)

            myParaValue_test = xml_Pre & myFirstPara_xPx & xml_Post
            myParaValue = myParaValue & myParaValue_test
            ' Cleaning runs on the whole accumulated string after every row, so characters from
            ' prefixes and suffixes are removed too.
            myParaValue = myFUNCTION_RemoveInvChar(myParaValue, my_Type)
        Next
        myFUNCTION_xmlParameterNameValue = myParaValue
    End Function

    ''' <summary>
    ''' Replaces the value with a date when the parameter name is an exact placeholder, and
    ''' otherwise returns the value unchanged. Uppercase placeholders use Today, and lowercase ones
    ''' use my_DateSelected. Both give zero-padded parts, for example "%date_selected%" gives
    ''' year_month_day.
    ''' </summary>
    Private Function myFUNCTION_ReplaceConstants(ByVal my_xml_ParameterName As String, _
                                                 ByVal my_ParameterValue As String, _
                                                 ByVal my_DateSelected As Date) As String
        Dim myYear As String = "0000"
        Dim myMonth As String = "00"
        Dim myDay As String = "00"
        Dim dateString As String = "0000_00_00"

        myYear = Format(my_DateSelected, "yyyy")
        myMonth = Format(my_DateSelected, "MM")
        myDay = Format(my_DateSelected, "dd")
        dateString = myYear & "_" & myMonth & "_" & myDay

        ' The uppercase and lowercase placeholders are separate cases only because Select Case
        ' compares strings by case under the default binary comparison.
        Select Case my_xml_ParameterName
            Case "%DATE_ACTUAL%"
                my_ParameterValue = Format(Today, "yyyy_MM_dd")
            Case "%YYYY%"
                my_ParameterValue = Format(Today, "yyyy")
            Case "%MM%"
                my_ParameterValue = Format(Today, "MM")
            Case "%DD%"
                my_ParameterValue = Format(Today, "dd")
            Case "%date_selected%"
                my_ParameterValue = dateString
            Case "%yyyy%"
                my_ParameterValue = myYear
            Case "%mm%"
                my_ParameterValue = myMonth
            Case "%dd%"
                my_ParameterValue = myDay
        End Select
        myFUNCTION_ReplaceConstants = my_ParameterValue
    End Function

    ''' <summary>
    ''' Deletes every occurrence of each listed character rather than replacing it. Type 1 removes
    ''' the characters Windows forbids in file names, so "A/1:B" becomes "A1B". Any type other than
    ''' 1 or 2 leaves the list empty, and the text is returned unchanged.
    ''' </summary>
    Private Function myFUNCTION_RemoveInvChar(ByVal ToCheck As String, ByVal Type As Integer) As String
        '1 for filename
        '2 for nwc

        Dim strToReplace1 As String
        strToReplace1 = ToCheck

        Dim i As Integer
        Dim strToCheck As String
        strToCheck = ""

        Select Case Type
            Case 1
                strToCheck = "\/:*?""<>|"
            Case 2
                strToCheck = "\:{}[];<>?'~"
        End Select

        For i = 1 To Len(strToCheck)

            ' Mid is 1-based, so i walks each character of the list once, and Replace starting at
            ' position 1 removes all of its occurrences.
            strToReplace1 = Replace(strToReplace1, Mid(strToCheck, i, 1), "", 1)

        Next i

        myFUNCTION_RemoveInvChar = strToReplace1

    End Function


End Class

End Namespace
