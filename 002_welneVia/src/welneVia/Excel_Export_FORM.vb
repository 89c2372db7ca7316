#Region "Imports"
Imports System.IO
Imports Autodesk.Revit
Imports Autodesk.Revit.UI
Imports Autodesk.Revit.DB
Imports Autodesk.Revit.ApplicationServices

Imports welneVia.aaa_Definition
Imports welneVia.aaa_Modules
#End Region

Namespace welneVia
''' <summary>
''' External Excel Exporter
''' </summary>
Partial Public Class Excel_Export_FORM
    ''' <summary>
    ''' Set by the Cancel button and by closing the window. It is only read in
    ''' myFUNCTION_FORM_UpdateProgressBar, so a cancel takes effect at the next percent step.
    ''' </summary>
    Dim CancelClicked As Boolean

    ' Initialize Form: Set language settings
    ' =======================================================
    Public Sub New()
        ' Set before InitializeComponent, so ApplyResources picks the resources for this UI
        ' culture.
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(aaa_Definition.lang_NAME)

        InitializeComponent()
    End Sub


    Sub Excel_Export_FORMLoad(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Set Progress Bar
        ' =======================================================
        ProgressBar_Export.Value = ProgressBar_Export.Minimum
        ' Shown modelessly, so the export code keeps running while DoEvents repaints the bar.
        Me.Show()
        Me.UseWaitCursor = True
    End Sub


    ''' <summary>
    ''' Closing the window by its title bar also stops the export at the next progress update.
    ''' </summary>
    Sub Excel_Export_FORMFormClosing(sender As Object, e As FormClosingEventArgs)
        CancelClicked = True
    End Sub


    Sub Button_CancelClick(ByVal sender As Object, ByVal e As System.EventArgs)
        CancelClicked = True
    End Sub
    
    ' #################################################################
    ' BAR
    ' #################################################################

    ' FUNCTION/SUB: TEST -> just for developing to check progress bar function
    ' =======================================================
    Public Sub mySUB_TestProcess()

        ' PROGRESS BAR 
        ' *******************************************************

        ' init ProgressBar - set value MINIMUM
        ProgressBar_Export.Value = ProgressBar_Export.Minimum

        ' SET PROGRESS BAR CONUTER
        ' TEST DURCH ZWICHENGESCHOBENE ZAHLENREIHE
        ' --------------------------------------------------------------------------------------------

        For counter_BAR As Integer = 1 To 100 Step 1

            ' init sub-process bar
            For counter_bar_UP As Integer = 1 To 50000004
                'nothing happens here really
            Next counter_bar_UP

            ' Bar command
            System.Windows.Forms.Application.DoEvents()

            ' Progress Bar
            ProgressBar_Export.Value = counter_BAR

            ' Progress Bar - TEXT
            Label_Percent.Text = CStr(counter_BAR) & "%"

            ' if Cancel ...
            If CancelClicked = True Then
                System.Windows.Forms.Application.DoEvents()
                Me.Close()
                MsgBox("Export cancelled.")
            End If
        Next counter_BAR

    End Sub


    ' FUNCTION/SUB: UPDATE OPROGRESS BAR
    ' =======================================================
    Public Function myFUNCTION_FORM_UpdateProgressBar(ByVal bar_act As Integer, ByVal bar_max As Integer, ByVal bar_txt As String) As Integer

        Dim bar_value As Integer = 0

        ' Truncates, while the caller rounds. For example, 3 of 200 gives 1.5, which the caller
        ' rounds to 2 and this shows as 1. bar_max must be above zero; callers only call from
        ' inside an element loop, so it is at least 1.
        bar_value = CInt(Int(100 / bar_max * bar_act))
        ' Clamped so that setting Value can never go past Maximum.
        If bar_value > ProgressBar_Export.Maximum Then
            bar_value = ProgressBar_Export.Maximum
        End If

        ' Progress Bar
        ProgressBar_Export.Value = bar_value

        ' Progress Bar - TEXT
        Label_Percent.Text = CStr(bar_value) & "%"
        ' Shows which of the three sheets is being filled.
        Label_Top.Text = bar_txt

        ' if Cancel ...
        If CancelClicked Then
            Me.Close()
            Return -1
        End If
        Return 1

    End Function


    ' #################################################################

    ' FUNCTION/SUB: EXCEL EXPORT - SET SCHEDULE DATA
    ' =======================================================
    Public Function myFUNCTION_CreateExcel(ByVal RevitDocument As Document, ByVal my_ElementSET As ElementSet, ByVal my_ElementSET_Doors As ElementSet, ByVal my_ElementSET_Rooms As ElementSet, ByVal my_ElementSET_Areas As ElementSet) As Boolean

        Dim FUNCTION_OUTPUT As Boolean = True

        '' Help in Revit API:
        '======================================================================
        ' http://answers.autodesk.com/education/forums/t/1514077

        Dim xlApp, xlWB, xlWS, xlSheet_Source, xlSheet As Object

        Dim range_SOURCE, range_TARGET As String

        Dim mycounter_SOURCE, mycounter_BAR_1, mycounter_BAR_2, mycounter_BAR_3 As Integer

        '' ProgressBar
        ProgressBar_Export.Minimum = 0
        ' A 0 to 100 range, matching the percent that myFUNCTION_FORM_UpdateProgressBar computes.
        ProgressBar_Export.Maximum = 100
        ProgressBar_Export.Step = 10
        ProgressBar_Export.Value = ProgressBar_Export.Minimum
        Me.Show()

        ' Info
        Dim mycounter_Schedules As Integer


        ' Convert internal unit to meter: Example: internal length 1.0 = m / 0.3048
        ' ---------------------------------------------
        Dim myExcelWS_VarLENGTH As Double
        Dim myExcelWS_VarAREA As Double
        Dim myExcelWS_NameLENGTH As String = "--"
        Dim myExcelWS_NameAREA As String = "--"

        myFUNCTION_DisplayUnit_IM(RevitDocument, myExcelWS_VarLENGTH, myExcelWS_VarAREA, myExcelWS_NameLENGTH, myExcelWS_NameAREA)

        '-----------------------------------------------------------------------------------------------------


        ' START EXCEL
        '-----------------------------------------------------------------------------------------------------

        'initialize Excel
        xlApp = CreateObject("Excel.Application")

        ' Stops before any workbook or sheet work when no Excel instance is available.
        If xlApp Is Nothing Then
            MsgBox("Unable to start Excel.")
            Exit Function
        End If

        ' Set Language - Culture 1033 = EN / 1031 = DE
        Dim xlsCultureInfo As System.Globalization.CultureInfo
        ' Switched for the Excel session and restored just before Excel is made visible, or when
        ' the export is cancelled.
        xlsCultureInfo = myFUNCTION_XlsCultureInfo_Set()

        ' Set visiblility
        xlApp.Visible = False

        ' create a new blank workbook
        xlWB = xlApp.Workbooks.Add
        ' This is the Worksheets collection, not a single sheet. Each Add inserts the new sheet
        ' before the active one and activates it, so the workbook ends up ordered Areas, Rooms,
        ' Doors.
        xlWS = xlWB.Worksheets

        ' Delete all other sheets
        Dim worksheetname As String = "xxx"
        Dim myworksheetNAME_Doors As String = "Doors"
        Dim myworksheetNAME_Rooms As String = "Rooms"
        Dim myworksheetNAME_Areas As String = "Areas"
        worksheetname = myworksheetNAME_Doors

        ' Schedule in Excel: Rename Sheet with Schedule-Name
        xlSheet = xlWS.Add()
        xlSheet.Name = worksheetname

        ' Removes the sheets a new workbook starts with. Doors is added first so the workbook
        ' always keeps at least one sheet while the others are deleted.
        For Each xlSHE As Object In xlWS
            If Not xlSHE.Name = worksheetname Then
                ' Turned off only around Delete, to suppress Excel's confirmation prompt for each
                ' sheet.
                xlApp.DisplayAlerts = False
                xlSHE.Delete()
                xlApp.DisplayAlerts = True
            End If
        Next

        ' Array of all visible Schedule field's - IMPORTANT to pull in each row the right values from source
        Dim my_AllParameterNames_xls(0) As String


        ' Test Counter: All ProgressBar
        Dim bar_MESSAGE As String = "Exporting..."
        Dim bar_counter_ACT As Integer = 0
        Dim bar_counter_OLD As Integer = 0
        Dim bar_counter_NEW As Integer = 0
        ' If all three sets are empty, no element loop runs and no percentage is ever computed, so
        ' the total of zero is never divided by.
        Dim bar_counter_MAX As Integer = my_ElementSET_Doors.Size + my_ElementSET_Rooms.Size + my_ElementSET_Areas.Size


        ' Set value of list to NOTHING
        Array.Resize(my_AllParameterNames_xls, 0)

        ' Sheet-Variable
        ' =======================================================
        Dim xl_ColMax, xl_RowMax, my_xl_Row As Integer

        ' Columns 1 to 4 are fixed. Parameter columns start at column 5.
        xl_ColMax = 4
        ' The header row plus one row per door. myFUNCTION_FormatCells shades and borders down to
        ' this row.
        xl_RowMax = my_ElementSET_Doors.Size + 1


        ' Write Header of Table
        With xlSheet
            .Cells(1, 1).Value = "ID"
            .Cells(1, 2).Value = "_Tag_"
            .Cells(1, 3).Value = "_Name_"
            .Cells(1, 4).Value = "_Level_"
        End With


        ' FUNCTION / SUB: FORMAT CELLS
        ' =======================================================
        myFUNCTION_FormatCells(xlSheet, xl_ColMax, xl_RowMax)


        ' Actual Row of Excel Schedule
        Dim my_xl_Row_ACT As Integer = 2

        '------------------------------------------------------------------------------------------------------------------------------------------------------------
        Dim myElement As Element
        '------------------------------------------------------------------------------------------------------------------------------------------------------------

        ' FORM - ProgressBar
        Dim bar_STRING As String


        '******************************************************************************
        ' FILL TABLE - DOOR
        '******************************************************************************

        '######################################################################################################################################################
        For Each myElement In my_ElementSET_Doors
            '######################################################################################################################################################


            ' FORM - Update ProgressBar
            '-----------------------------------------------------------------------------------------------------
            bar_MESSAGE = "Exporting doors (1/3)..."
            bar_counter_ACT = bar_counter_ACT + 1
            ' The shared counter runs across doors, rooms and areas, so one bar covers all three
            ' sheets. The form is updated only when the rounded percent goes up, which means about
            ' 100 updates in total. For example, with 400 elements it updates every 4th element.
            bar_counter_NEW = CInt(Math.Round(bar_counter_ACT / bar_counter_MAX * 100))
            If bar_counter_NEW > bar_counter_OLD Then
                bar_counter_OLD = bar_counter_NEW

                ' FORM - Update ProgressBar
                System.Windows.Forms.Application.DoEvents()

                ' -1 means cancel. Excel quits without a save prompt and is never shown; the form
                ' has already been closed by the update.
                If myFUNCTION_FORM_UpdateProgressBar(bar_counter_ACT, bar_counter_MAX, bar_MESSAGE) = -1 Then
                    ' Close Excel without saving
                    xlApp.DisplayAlerts = False
                    xlApp.Quit()
                    myFUNCTION_XlsCultureInfo_Restore(xlsCultureInfo)
                    Exit Function
                End If
            End If
            '-----------------------------------------------------------------------------------------------------


            ' FORMAT ALT - with GREY
            If my_xl_Row_ACT Mod 2 = 0 Then
                myFUNCTION_FormatRows(xlSheet, xl_ColMax, my_xl_Row_ACT)
            End If

            xlSheet.Cells(my_xl_Row_ACT, 1).Value = myElement.Id.IntegerValue
            Dim input1 As Parameter = myElement.Parameter(BuiltInParameter.ALL_MODEL_MARK)
            If Not input1 Is Nothing Then
                xlSheet.Cells(my_xl_Row_ACT, 2).Value = input1.AsString()
            End If

            ' Column 3 is the element name; column 4 stays empty when the element has no level.
            xlSheet.Cells(my_xl_Row_ACT, 3).Value = myElement.Name.ToString()
            Dim myLevel As Level
            myLevel = myElement.Level
            If Not myLevel Is Nothing Then
                xlSheet.Cells(my_xl_Row_ACT, 4).Value = myLevel.Name
            End If

            ' Get HEADER
            '----------------------------------------------
            If my_xl_Row_ACT = 2 Then
                ' The header list is sized from the first element of the set only. Parameters that
                ' later elements have and the first one lacks get no column and are skipped in
                ' myFUNCTION_CreateParameters.
                Array.Resize(my_AllParameterNames_xls, myElement.Parameters.Size)
            End If

            ' CREATE - SUB-FUNCTION: Create Parameters
            myFUNCTION_CreateParameters(RevitDocument, xlApp, xlSheet, my_xl_Row_ACT, xl_ColMax, xl_RowMax, myElement, my_AllParameterNames_xls)

            my_xl_Row_ACT = my_xl_Row_ACT + 1

            '######################################################################################################################################################
        Next
        '######################################################################################################################################################

        'AutoFit
        xlSheet.Columns.EntireColumn.AutoFit

        'Select
        xlSheet.Cells(1, 1).Select


        '------------------------------
        ' ROOM ELEMENTS - fill data
        '------------------------------

        bar_STRING = "Exporting..."
        ' One loop body serves both rooms (2) and areas (3). Only the sheet name, the element set
        ' and the bar text change.
        For my_Count As Integer = 2 To 3

            Select Case my_Count
                Case 2
                    worksheetname = myworksheetNAME_Rooms
                    my_ElementSET = my_ElementSET_Rooms
                    bar_STRING = "Exporting rooms (2/3)..."
                Case 3
                    worksheetname = myworksheetNAME_Areas
                    my_ElementSET = my_ElementSET_Areas
                    bar_STRING = "Exporting areas (3/3)..."
            End Select

            'Add a new worksheet
            xlSheet = xlWS.Add()
            xlSheet.Name = worksheetname


            ' Set value of list to NOTHING
            Array.Resize(my_AllParameterNames_xls, 0)


            ' Sheet-Variable-Rows
            ' =======================================================
            xl_ColMax = 4
            ' Row count for this sheet's set, used for the first-column shading and the read-only
            ' column height.
            xl_RowMax = my_ElementSET.Size + 1


            ' Write Header of Table
            With xlSheet
                .Cells(1, 1).Value = "ID"
                .Cells(1, 2).Value = "_Area_"
                .Cells(1, 3).Value = "_Unit_"
                .Cells(1, 4).Value = "_Level_"
            End With


            ' FUNCTION / SUB: FORMAT CELLS
            ' =======================================================
            myFUNCTION_FormatCells(xlSheet, xl_ColMax, xl_RowMax)

            ' Format Column: AREA 2 coma number
            xlSheet.Columns("B:B").NumberFormatLocal = "# ##0,00"


            ' Actual Row of Excel Schedule
            my_xl_Row_ACT = 2

            '******************************************************************************
            ' FILL TABLE - ROOM + AREA
            '******************************************************************************

            '######################################################################################################################################################
            For Each myElement In my_ElementSET
                '######################################################################################################################################################


                ' FORM - Update ProgressBar
                '-----------------------------------------------------------------------------------------------------
                bar_MESSAGE = bar_STRING
                bar_counter_ACT = bar_counter_ACT + 1
                bar_counter_NEW = CInt(Math.Round(bar_counter_ACT / bar_counter_MAX * 100))
                If bar_counter_NEW > bar_counter_OLD Then
                    bar_counter_OLD = bar_counter_NEW
                    '-----------------------------------------------------------------------------------------------------

                    ' FORM - Update ProgressBar
                    System.Windows.Forms.Application.DoEvents()

                    ' Same cancel handling as for doors.
                    If myFUNCTION_FORM_UpdateProgressBar(bar_counter_ACT, bar_counter_MAX, bar_MESSAGE) = -1 Then
                        ' Close Excel without saving
                        xlApp.DisplayAlerts = False
                        xlApp.Quit()
                        myFUNCTION_XlsCultureInfo_Restore(xlsCultureInfo)
                        Exit Function
                    End If
                End If
                '-----------------------------------------------------------------------------------------------------

                ' FORMAT ALT - with GREY
                If my_xl_Row_ACT Mod 2 = 0 Then
                    myFUNCTION_FormatRows(xlSheet, xl_ColMax, my_xl_Row_ACT)
                End If

                xlSheet.Cells(my_xl_Row_ACT, 1).Value = myElement.Id.IntegerValue

                ' An element without ROOM_AREA leaves the area cell empty but still gets its unit
                ' and level.
                Dim input1 As Parameter = myElement.Parameter(BuiltInParameter.ROOM_AREA)
                If Not IsNothing(input1) Then
                    ' ROOM_AREA is stored in internal units; multiplying by the area factor gives
                    ' the display unit named in column 3.
                    xlSheet.Cells(my_xl_Row_ACT, 2).Value = input1.AsDouble * myExcelWS_VarAREA
                End If

                ' The same unit name is written on every row so each area value carries its unit.
                xlSheet.Cells(my_xl_Row_ACT, 3).Value = myExcelWS_NameAREA

                Dim myLevel As Level
                myLevel = myElement.Level
                If Not myLevel Is Nothing Then
                    xlSheet.Cells(my_xl_Row_ACT, 4).Value = myLevel.Name
                End If

                ' Get HEADER
                '----------------------------------------------
                If my_xl_Row_ACT = 2 Then
                    Array.Resize(my_AllParameterNames_xls, myElement.Parameters.Size)
                End If

                ' CREATE - SUB-FUNCTION: Create Parameters
                myFUNCTION_CreateParameters(RevitDocument, xlApp, xlSheet, my_xl_Row_ACT, xl_ColMax, xl_RowMax, myElement, my_AllParameterNames_xls)

                my_xl_Row_ACT = my_xl_Row_ACT + 1

                '######################################################################################################################################################
            Next
            '######################################################################################################################################################

            'AutoFit
            xlSheet.Columns.EntireColumn.AutoFit

            'Select
            xlSheet.Cells(1, 1).Select

        Next my_Count


        '------------------------------
        ' SWITCH TO EXCEL ... ready :-)
        '------------------------------

        ' Reset Language - Culture
        myFUNCTION_XlsCultureInfo_Restore(xlsCultureInfo)

        ' Set visiblility
        xlApp.Visible = True

        ' Closing also raises FormClosing and sets CancelClicked. This no longer matters because
        ' every element has been written.
        Me.Close()

        Return FUNCTION_OUTPUT

    End Function

    ' FUNCTION / SUB: FORMAT CELLS
    ' 
    ' ACHTUNG! zu diesem Zeitpunkt Probleme mit Revit-Text / Revit-Zahlen Format
    ' nur String bzw. Alphanumerisch aktiv: so bleibt die Kyrillische "TextMarge"
    ' erhalten!

    ' =======================================================
    Public Function myFUNCTION_FormatCells(ByVal my_xlWorksheet As Object, ByVal my_xl_ColMax As Integer, ByVal my_xl_RowMax As Integer) As Boolean
        Dim myRANGE As Object
        With my_xlWorksheet

            ' Set TOP rows BOLD + Center
            myRANGE = .Rows("1:1")
            With myRANGE
                .Font.Bold = True
                .HorizontalAlignment = 3
            End With

            ' Set First column ITALIC
            myRANGE = .Columns("A:A")
            With myRANGE
                .Font.Italic = True
            End With

            ' Set Header / Parameters Name / Top Left Cell GREY
            myRANGE = .Range(.Cells(1, 1), .Cells(1, my_xl_ColMax))

            With myRANGE
                .Interior.Color = RGB(190, 190, 190)
                .Borders(4).LineStyle = 9
                .Borders(4).Weight = 4
            End With

            '***************************************************************************************
            ' Set 1st collumn GREY
            myRANGE = .Range(.Cells(1, 1), .Cells(my_xl_RowMax, 1))
            '***************************************************************************************

            With myRANGE
                .Interior.Color = RGB(190, 190, 190)
                .Borders(2).LineStyle = 1
                .Borders(2).Weight = 3
            End With


            ' Border of last column
            myRANGE = .Range(.Cells(1, my_xl_ColMax), .Cells(my_xl_RowMax, my_xl_ColMax))

            With myRANGE
                .Borders(2).LineStyle = 1
                .Borders(2).Weight = 3
            End With

        End With

        Return True

    End Function

    ' FUNCTION / SUB: FORMAT ROWS
    ' =======================================================
    Public Function myFUNCTION_FormatRows(ByVal my_xlWorksheet As Object, ByVal my_xl_ColMax As Integer, ByVal my_xl_Row As Integer) As Boolean
        Dim myRANGE As Object

        my_xlWorksheet.Cells(my_xl_Row, 1).Select

        With my_xlWorksheet

            ' Set first cell GREY
            myRANGE = .Range(.Cells(my_xl_Row, 1), .Cells(my_xl_Row, 1))
            With myRANGE
                .Interior.Color = RGB(170, 170, 170)
            End With

            ' Set rest of row LIGHT GREY
            myRANGE = .Range(.Cells(my_xl_Row, 2), .Cells(my_xl_Row, my_xl_ColMax))
            With myRANGE
                .Interior.Color = RGB(220, 220, 220)
            End With

        End With

    End Function

    ' GET / Find GUID of Shared Parameter Name
    ' -------------------------------------------------------------------------------------------------
    ' Read the GUID of a parameter in a shared parameter file
    ' based on the name of the parameter set and parameter itself
    ' this function may be useful, for example, when attempting to use the Revit's ProjectParameter:Insert method
    ' which requires a parameter pulled from a shared parameter file as an argument.

    Public Function myFUNCTION_FindGuid(ByVal application As Autodesk.Revit.ApplicationServices.Application, ByVal ParameterGroup As String, ByVal ParameterName As String) As Guid

        Dim sharedParamFile As DefinitionFile = application.OpenSharedParameterFile()
        Dim spg As DefinitionGroup = sharedParamFile.Groups(ParameterGroup)
        Dim def As Definition = spg.Definitions(ParameterName)

        ' Find Parameter by Name
        Dim extdef As ExternalDefinition = CType(def, ExternalDefinition)
        ' CType lets Nothing through but throws for a definition of another type, so this branch
        ' is taken only when def is Nothing.
        If extdef Is Nothing Then
        Else
            Return extdef.GUID()
        End If

    End Function

    ' CREATE Schedule Data Parameter:
    Public Function myFUNCTION_CreateParameters(ByVal RevitDocument As Document, ByVal my_xlApp As Object, ByVal my_xlWorksheet As Object, ByVal my_xl_Row As Integer, ByVal my_xl_ColMax As Integer, ByVal my_xl_RowMax As Integer, ByVal my_Element As Element, ByRef my_AllParameterNames As System.Array) As Boolean

        ' Return Value
        Dim FUNCTION_OUTPUT As Boolean = True

        Dim i, counter_FIELD_MAX, myPARAMETER_COUNTER_ACT, myPARAMETER_COUNTER_ALL As Integer

        Dim myPARAMETER As Parameter
        Dim myCOLLECTION_PARAMETER As ParameterSet
        Dim myEL_Type As ElementType

        ' #################################################################

        ' Value for Max - new XLS is replaced in 2007 with 16384, for before 12 XLS is 256
        Dim myEXCEL_MAX_COL As Integer = 16384
        ' Excel before version 12 has 256 columns; later versions have 16384.
        If my_xlApp.Version < 12 Then
            myEXCEL_MAX_COL = 256
        End If

        ' #################################################################

        ' GET HEADER DETAILS
        ' Array of ALL data parameters
        If my_xl_Row = 2 Then

            ' unlock to ad new values
            my_xlWorksheet.Cells.Locked = False

            ' list all FIELD = PARAMETER to array
            '-------------------------------------------------------------------------------------------------
            myPARAMETER_COUNTER_ACT = 0
            ' The caller must have resized my_AllParameterNames to Parameters.Size before row 2,
            ' or this index runs past the end of the array.
            For Each myPARAMETER In my_Element.Parameters
                my_AllParameterNames(myPARAMETER_COUNTER_ACT) = myPARAMETER.Definition.Name
                myPARAMETER_COUNTER_ACT = myPARAMETER_COUNTER_ACT + 1
            Next

            ' sort array list alphabetical
            '-------------------------------------------------------------------------------------------------
            Array.Sort(my_AllParameterNames)
            ' Caps the parameter columns to what fits after the fixed columns. With 16384 columns
            ' and 4 fixed columns, at most 16380 parameter names get a header and the rest are
            ' dropped.
            counter_FIELD_MAX = my_AllParameterNames.Length
            If my_AllParameterNames.Length > myEXCEL_MAX_COL - my_xl_ColMax Then
                counter_FIELD_MAX = myEXCEL_MAX_COL - my_xl_ColMax
            End If

            ' New COL
            Dim my_Col As String

            For counter_FIELD_ACT As Integer = 1 To counter_FIELD_MAX
                ' Get FIELD = PARAMETER Name
                my_Col = my_AllParameterNames(counter_FIELD_ACT - 1)

                ' NEW - slower way - setting cell value per cell - for formatting purpose
                Dim myExcelCell As Object = my_xlWorksheet.Cells(1, (my_xl_ColMax + counter_FIELD_ACT))
                myExcelCell.Value = my_Col

                ' FORMAT Cell - FIELD = PARAMETER Text
                myExcelCell.Borders(4).LineStyle = 9  'xlNone=-4142 / xlContinuous=1 / xlDot=-4115 / xlDouble=-4119
                myExcelCell.Borders(4).Weight = 4  'xlThin = 2 / xlMedium = -4138 / xlThick = 4
                ' FORMAT Cell - GREY
                If my_Col = my_Parameter101Name Or
                    my_Col = my_Parameter102Name Or
                    my_Col = my_Parameter103Name Or
                    my_Col = my_Parameter104Name Or
                    my_Col = my_Parameter105Name Or
                    my_Col = my_Parameter106Name Or
                    my_Col = my_Parameter107Name Then
                    ' These RT_ headers are shaded like the fixed header columns.
                    myExcelCell.Interior.Color = RGB(190, 190, 190)
                End If

            Next counter_FIELD_ACT

        End If


        ' #################################################################
        ' Starting FILLING with VALUES

        myPARAMETER_COUNTER_ALL = 0
        myPARAMETER_COUNTER_ACT = my_AllParameterNames.Length

        ' Values are placed by looking up the parameter name in the sorted header list, so each
        ' value lands under its header whatever order the element lists its parameters in. If two
        ' parameters share a name, IndexOf returns the first match, so both write to the same
        ' column and the later one wins.
        For Each myPARAMETER In my_Element.Parameters

            ' iCOUNTER
            myPARAMETER_COUNTER_ALL = myPARAMETER_COUNTER_ALL + 1

            ' If is nothing then skip ... not good but to jump into next entry
            If myPARAMETER Is Nothing Or myPARAMETER.Definition Is Nothing Then
                Continue For
            End If

            ' Find Parameter by Name
            Dim myPARAMETER_COUNTER As Integer = Array.IndexOf(my_AllParameterNames, myPARAMETER.Definition.Name)

            ' Checking first... Find Parameter by Name
            '----------------------------------------------------------
            If myPARAMETER_COUNTER >= 0 Then
            Else
                ' A name missing from the header list has no column, so its value is not written.
                Continue For
            End If

            ' Column NR to be filled
            Dim my_Col As Integer = my_xl_ColMax + myPARAMETER_COUNTER + 1

            ' Check if Max Col already reachted
            If myEXCEL_MAX_COL < my_Col Then
                ' This matches the cap above, so a value never lands past the last header column.
                Continue For
            End If


            ' Convert internal unit to meter: Example: internal length 1.0 = m / 0.3048
            Dim myEXCEL_LENGTH As Double = 1.0

            ' CHECK VALUE
            '----------------------------------------------------------
            Select Case myPARAMETER.StorageType
                ' None and ElementId write nothing, so those cells stay empty.
                Case StorageType.None
                Case StorageType.String
                    ' A null string leaves the cell empty instead of writing an empty value.
                    If (Not myPARAMETER.AsString() Is Nothing) Then
                        my_xlWorksheet.Cells(my_xl_Row, my_Col).Value = myPARAMETER.AsString()
                    End If
                Case StorageType.Integer
                    my_xlWorksheet.Cells(my_xl_Row, my_Col).Value = myPARAMETER.AsInteger()
                Case StorageType.Double
                    ' Each double is scaled by its own parameter's conversion factor.
                    ' NumberFormatLocal takes the pattern in Excel's local separators, with two
                    ' decimals.
                    my_xlWorksheet.Cells(my_xl_Row, my_Col).Value = myPARAMETER.AsDouble * myFUNCTION_ConvertUnit_IM(RevitDocument, myPARAMETER)

                    my_xlWorksheet.Cells(my_xl_Row, my_Col).NumberFormatLocal = "# ##0,00"
                Case StorageType.ElementId
            End Select


            ' FORMAT READ-ONLY COLUMN - only on first data row
            '********************************************************************************************
            ' FORMAT Cell - LOCKED
            If my_xl_Row = 2 Then
                ' Read-only is decided from the first element and applied to the whole column,
                ' header through my_xl_RowMax. The sheet was unlocked before the headers were
                ' written, so only these columns carry Locked. Locked only takes effect once the
                ' sheet is protected.
                If myPARAMETER.IsReadOnly = True Then
                    With my_xlWorksheet.Range(my_xlWorksheet.Cells(1, my_Col), my_xlWorksheet.Cells(my_xl_RowMax, my_Col))
                        .Interior.Color = RGB(255, 200, 200)
                        .Locked = True
                    End With
                End If
            End If
            '********************************************************************************************

        Next

    End Function


    '------------------------------------------------------------------------------------------------------------------------------------------------------------

End Class
End Namespace
