Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Autodesk.Revit.DB
Imports RevitStub
Imports Xunit

''' <summary>What lies behind the licence check, called directly: the per-element functions, the forms, the
''' settings and the Excel export through the Excel stand-in.</summary>
Public Class BehindKeyTests

    ''' <summary>
    ''' Finds the member by name among public and non-public, instance and shared members, so
    ''' private functions of the commands can be called. Pass Nothing as the target for shared or
    ''' module functions. Invoke hands back an Object that the callers convert to Integer or String.
    ''' An exception inside the called code reaches the test wrapped in a TargetInvocationException.
    ''' </summary>
    Private Shared Function Call_(ByVal target As Object, ByVal type As Type, ByVal name As String, ParamArray args() As Object) As Object
        Return type.GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.Static).Invoke(target, args)
    End Function

    ''' <summary>
    ''' Compares the value string of the parameter, that is its text as formatted, not the raw
    ''' stored value.
    ''' </summary>
    Private Shared Function Value(ByVal e As Element, ByVal name As String) As String
        Return e.LookupParameter(name).AsValueString()
    End Function

    <Fact>
    Public Sub Door_update_turns_the_door_to_its_room_and_writes_both_rooms()
        Dim doc As Document = TestModel.Load()
        Dim door As FamilyInstance = doc.Element(New ElementId(300))
        ' The two flag and settings pairs switch on the room rules from settings 1 and the swing
        ' rules from settings 2. The later tests pass False with Nothing to leave one pair out.
        Dim result As Integer = Call_(New welneVia.Door_UpdateDoorParameter, GetType(welneVia.Door_UpdateDoorParameter), "myFUNCTION_DoUpdate",
            TestModel.CommandData(doc), door, 1, 1, True, welneVia.xmlRead_Parameter(False, 1), True, welneVia.xmlRead_Parameter(False, 2))

        ' A result of 1 means the door was updated. Its FromRoom becoming 400 shows the door was
        ' turned towards that room.
        Assert.Equal(1, result)
        Assert.Equal(400, door.FromRoom.Id.IntegerValue)
        ' Room A is 400 and room B is 401, each written as id, number and name. The expected "Hall
        ' " keeps the trailing space of the name as the model stores it.
        Assert.Equal({"400", "101", "Office", "401", "102", "Hall "},
                     {Value(door, "RT_RoomA_Id"), Value(door, "RT_RoomA_Number"), Value(door, "RT_RoomA_Name"), Value(door, "RT_RoomB_Id"), Value(door, "RT_RoomB_Number"), Value(door, "RT_RoomB_Name")})
        Assert.Equal("Hall 102", Value(door, "Comments"))
    End Sub

    <Fact>
    Public Sub Door_update_asks_for_the_shared_parameters_when_a_door_lacks_them()
        Dim doc As Document = TestModel.Load()
        Dim result As Integer = Call_(New welneVia.Door_UpdateDoorParameter, GetType(welneVia.Door_UpdateDoorParameter), "myFUNCTION_DoUpdate",
            TestModel.CommandData(doc), doc.Element(New ElementId(301)), 1, 1, False, Nothing, False, Nothing)
        ' With both rule sets off, door 301 still returns 99, because it lacks the shared
        ' parameters the update writes.
        Assert.Equal(99, result)
    End Sub

    <Fact>
    Public Sub Door_update_applies_every_swing_rule()
        Dim doc As Document = TestModel.Load()
        Dim door As FamilyInstance = doc.Element(New ElementId(300))
        Dim type As Element = doc.Element(New ElementId(120))
        ' The source values are put on the door's type element 120, not on the door, so the rules
        ' read them through the type.
        For Each name As String In {"Swing", "Swing reversed", "Handle", "Handle reversed"}
            type.AddParameter(name, name & " value")
        Next
        door.AddParameter("RT_Swing", "")
        door.AddParameter("RT_Handle", "")
        ' The rules are stored in one column per rule, starting at index 1. Row 1 is the source
        ' parameter, row 2 the reversed source and row 3 the target on the door. The door as
        ' loaded takes the row 1 value.
        Dim rules(3, 2) As String
        rules(1, 1) = "Swing" : rules(2, 1) = "Swing reversed" : rules(3, 1) = "RT_Swing"
        rules(1, 2) = "Handle" : rules(2, 2) = "Handle reversed" : rules(3, 2) = "RT_Handle"
        Call_(New welneVia.Door_UpdateDoorParameter, GetType(welneVia.Door_UpdateDoorParameter), "myFUNCTION_DoUpdate",
            TestModel.CommandData(doc), door, 1, 1, False, Nothing, True, rules)

        Assert.Equal({"Swing value", "Handle value"}, {Value(door, "RT_Swing"), Value(door, "RT_Handle")})
    End Sub

    <Fact>
    Public Sub Door_update_with_one_room_skips_only_the_rules_of_the_missing_side()
        Dim doc As Document = TestModel.Load()
        Dim door As FamilyInstance = doc.Element(New ElementId(300))
        door.ToRoom = Nothing
        ' Both rules copy Name into Comments, and rows 4 and 5 stay empty. They differ only in row
        ' 3, "0" against "1". With ToRoom cleared, only one of those two values has a room to read
        ' from.
        Dim rules(5, 2) As String
        rules(1, 1) = "Name" : rules(2, 1) = "Comments" : rules(3, 1) = "0" : rules(4, 1) = "" : rules(5, 1) = ""
        rules(1, 2) = "Name" : rules(2, 2) = "Comments" : rules(3, 2) = "1" : rules(4, 2) = "" : rules(5, 2) = ""
        Call_(New welneVia.Door_UpdateDoorParameter, GetType(welneVia.Door_UpdateDoorParameter), "myFUNCTION_DoUpdate",
            TestModel.CommandData(doc), door, 1, 1, True, rules, False, Nothing)

        Assert.Equal("Hall 102", Value(door, "Comments"))
    End Sub

    <Fact>
    Public Sub Shared_parameters_are_created_and_bound_to_doors_windows_and_sheets()
        Dim doc As Document = TestModel.Load()
        ' A fresh temp file is the shared parameter file, so the definitions the command writes
        ' can be read back from it. New Boolean(16) {} is 17 False flags.
        doc.Application.SharedParametersFilename = Path.GetTempFileName()
        Dim cmd As New welneVia.CreateSharedParameter
        Call_(cmd, cmd.GetType(), "myFUNCTION_CreateSharedParameterFile", TestModel.CommandData(doc), New Boolean(16) {})

        ' The created parameters are found bound on door 301 and on sheet 102, and the group name
        ' is in the file.
        Assert.NotNull(doc.Element(New ElementId(301)).LookupParameter("RT_RoomB_Name"))
        Assert.NotNull(doc.Element(New ElementId(102)).LookupParameter("RT_CurrentRevision"))
        Assert.Contains("RT_Group_Door", File.ReadAllText(doc.Application.SharedParametersFilename))
    End Sub

    <Fact>
    Public Sub Shared_parameters_with_no_file_set_keep_the_definitions_of_the_default_file()
        Dim doc As Document = TestModel.Load()
        ' The relative path resolves against the working directory. The Finally block deletes this
        ' file even when the assertion fails.
        Dim defaultFile As String = "..\welneVia_SharedParameters.txt"
        File.WriteAllText(defaultFile, String.Join(vbTab, "GROUP", "1", "My_Group") & vbCrLf & String.Join(vbTab, "PARAM", Guid.NewGuid().ToString(), "My_Param", "TEXT", "", "1", "1") & vbCrLf)
        Try
            ' An empty file name makes the command fall back to the default file. The test checks
            ' that the definition written before the call survives.
            doc.Application.SharedParametersFilename = ""
            Dim cmd As New welneVia.CreateSharedParameter
            Call_(cmd, cmd.GetType(), "myFUNCTION_CreateSharedParameterFile", TestModel.CommandData(doc), New Boolean(16) {})
            Assert.Contains("My_Param", File.ReadAllText(defaultFile))
        Finally
            File.Delete(defaultFile)
        End Try
    End Sub

    <Fact>
    Public Sub Renumbering_closes_the_gaps_and_skips_marks_that_are_no_numbers()
        Dim doc As Document = TestModel.Load()
        Dim doors As New ElementSet
        For Each id As Integer In {300, 301, 302, 303}
            doors.Insert(doc.Element(New ElementId(id)))
        Next
        ' The type is fetched by its name from the command assembly, and it is called with no
        ' target as a shared function. The last argument is 1.
        Dim renumbered As Integer = Call_(Nothing, GetType(welneVia.Renumber_Doors).Assembly.GetType("welneVia.Renumber__Elements"), "myFUNCTION_ReNumber", doc, doors, 1)

        ' Four doors go in and three are renumbered. The one whose mark is "X" is not a number, so
        ' it keeps its mark.
        Assert.Equal(3, renumbered)
        Assert.Equal({"5", "3", "4", "X"}, doors.Cast(Of Element).Select(Function(e) Value(e, "ALL_MODEL_MARK")).ToArray())
    End Sub

    <Fact>
    Public Sub Count_sums_areas_by_category_and_the_form_lists_the_counts()
        Dim doc As Document = TestModel.Load()
        ' Areas(4) has five slots, 0 to 4, one per category index. The counts dictionary gathers
        ' the number of elements under each category name.
        Dim areas(4) As Double
        Dim counts As New Dictionary(Of String, Integer)
        For Each id As Integer In {200, 300, 301, 302, 400, 401}
            Call_(New welneVia.CountElements, GetType(welneVia.CountElements), "myFUNCTION_DoCheck", doc, doc.Element(New ElementId(id)), 1, 6, areas, counts)
        Next
        ' Of the six elements (wall 200, doors 300 to 302, rooms 400 and 401), only slots 1 and 2
        ' receive area: 150 and 300.
        Assert.Equal({0.0, 150.0, 300.0, 0.0, 0.0}, areas)

        Dim form As New welneVia.CountElements_FORM, names() As String = Nothing
        form.SetFormValue("All", {"", "150", "300", "0", "0"}, "m²", counts)
        Forms.Start()
        ' The handler runs once the dialog shows. It reads column 2 of the list and then closes
        ' the form, so ShowDialog returns.
        Forms.Answer("CountElements_FORM", Sub(f)
                                               names = CType(Forms.Find(f, "ListView_Element"), ListView).Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).ToArray()
                                               f.Close()
                                           End Sub)
        form.ShowDialog()
        Assert.Equal({"Walls", "Rooms", "Doors"}, names)
        ' The sum box shows 6, one for each element passed to the check.
        Assert.Equal("6", Forms.Find(form, "TextBox_ElementSum").Text)
    End Sub

    <Fact>
    Public Sub Element_properties_list_location_parameters_and_open_laid_out()
        Dim doc As Document = TestModel.Load()
        Dim door As Element = doc.Element(New ElementId(300))
        ' The location text starts with its kind: a point for door 300 and a curve for wall 200.
        Assert.StartsWith("LocationPoint", welneVia.ElementPropertiesX.ListLocation(door))
        Assert.Contains("ALL_MODEL_MARK: 12", welneVia.ElementPropertiesX.ListParametersInst(door))
        Assert.StartsWith("LocationCurve", welneVia.ElementPropertiesX.ListLocation(doc.Element(New ElementId(200))))

        ' The form is only constructed, never shown. Its controls and their layout are read as the
        ' constructor leaves them.
        Dim form As New welneVia.ElementProperties_FORM
        Assert.Equal("Instance parameters", Forms.Find(form, "TAB_InstanceParameters").Text)
        Assert.True(Forms.Find(form, "TabControl_1").Width > 500)
    End Sub

    <Fact>
    Public Sub Imported_CAD_is_found_by_its_name_and_listed_by_id()
        Dim doc As Document = TestModel.Load()
        Dim cmd As New welneVia.ManageImportedCAD
        ' The array is handed to Invoke whole, so the ByRef name and extension written by the
        ' function come back in args(4) and args(5).
        Dim args() As Object = {doc, doc.Element(New ElementId(500)), 1, 2, "", ""}
        Assert.Equal(1, Call_(cmd, cmd.GetType(), "myFUNCTION_DoCheck", args))
        Assert.Equal({"plan.dwg", "dwg"}, {args(4), args(5)})
        ' Wall 200 returns 0 and its literal arguments are discarded.
        Assert.Equal(0, Call_(cmd, cmd.GetType(), "myFUNCTION_DoCheck", doc, doc.Element(New ElementId(200)), 2, 2, "", ""))

        Dim form As New welneVia.ManageImportedCAD_FORM
        ' Each entry is one column of the 6 by 2 array. The first row of that column becomes the
        ' item text, the id "500".
        form.SetFormValue(doc, New String(,) {{"500", ""}, {"1", ""}, {"plan.dwg", ""}, {"dwg", ""}, {"<Not known>", ""}, {"", ""}})
        Assert.Equal("500", form.ListView_Dwg.Items(0).Text)
    End Sub

    <Fact>
    Public Sub Excel_export_writes_doors_rooms_and_areas_to_a_workbook()
        Dim doc As Document = TestModel.Load()
        ' The registered answer leaves the export dialog's controls untouched.
        Forms.Answer("Excel_Export_FORM", Sub(f)
                                          End Sub)
        Dim doors As New ElementSet, rooms As New ElementSet
        doors.Insert(doc.Element(New ElementId(300)))
        rooms.Insert(doc.Element(New ElementId(400)))
        rooms.Insert(doc.Element(New ElementId(401)))
        Dim book As String = Path.Combine(Path.GetTempPath(), "Book1.xlsx")
        ' Deleting any earlier Book1.xlsx ensures the workbook opened below is the one this call
        ' writes.
        File.Delete(book)

        ' The four sets are passed with doors second and rooms third, and the other two empty.
        ' Call is needed to invoke a method directly on a New expression.
        Call New welneVia.Excel_Export_FORM().myFUNCTION_CreateExcel(doc, New ElementSet, doors, rooms, New ElementSet)

        Dim excel As Object = CreateObject("Excel.Application")
        Dim wb As Object = excel.Workbooks.Open(book)
        Dim sheets As New Dictionary(Of String, Object)
        For Each ws As Object In wb.Worksheets
            sheets.Add(ws.Name, ws)
        Next
        Assert.Equal({"Areas", "Rooms", "Doors"}, sheets.Keys)
        Assert.Equal("12", CStr(sheets("Doors").Cells(2, 2).Value))
        ' The two rooms hold 300 square feet in internal units. In the metric model they are
        ' exported as 300 × 0.3048 × 0.3048 = 27.870912 m², compared to 6 decimals.
        Assert.Equal(300.0 * 0.3048 * 0.3048, CDbl(sheets("Rooms").Cells(2, 2).Value) + CDbl(sheets("Rooms").Cells(3, 2).Value), 6)
        excel.Quit()
    End Sub

    <Fact>
    Public Sub Excel_export_cancelled_gives_back_the_culture()
        Dim doc As Document = TestModel.Load()
        Dim doors As New ElementSet
        doors.Insert(doc.Element(New ElementId(300)))
        Dim before As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' The thread runs in de-DE here. The cancelled export must put that culture back and not
        ' leave the English one the Excel work switches to.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Dim form As New welneVia.Excel_Export_FORM
            ' Cancelling before the export starts makes CreateExcel stop early, so the test checks
            ' that culture is restored on that path too.
            form.Button_CancelClick(Nothing, EventArgs.Empty)
            form.myFUNCTION_CreateExcel(doc, New ElementSet, doors, New ElementSet, New ElementSet)
            Assert.Equal("de-DE", Threading.Thread.CurrentThread.CurrentCulture.Name)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = before
        End Try
    End Sub

    <Fact>
    Public Sub Room_import_dialog_offers_the_phases_and_element_types()
        Dim form As New welneVia.Excel_ImportRoom_FORM
        form.SetFormValue({"Existing", "New Construction"}, {"Rooms", "Areas"})
        ' SetFormValue preselects the last phase and the first element type, as asserted.
        Assert.Equal("New Construction", form.ComboBox_Phases.SelectedItem)
        Assert.Equal("Rooms", form.ComboBox_Types.SelectedItem)
    End Sub

    <Fact>
    Public Sub DWG_export_selection_dialog_hands_on_the_checked_sheet()
        Dim doc As Document = TestModel.Load()
        Forms.Start()
        Forms.Answer("DWG_ExportSelection_FORM", Sub(f)
                                                     ' The handler ticks the first sheet and clicks OK.
                                                     ' No view is ticked, so the view set stays empty.
                                                     CType(Forms.Find(f, "CheckedListBox_Sheets"), CheckedListBox).SetItemChecked(0, True)
                                                     Forms.Set(f, "click", "Button_OK")
                                                 End Sub)
        Dim form As New welneVia.DWG_Export_FORM
        ' Passing "5" selects RadioButton_5, as the assertion after the dialog shows.
        form.SetFormValue(TestModel.CommandData(doc), "5", Path.GetTempPath(), New Drawing.Printing.PrinterSettings.StringCollection({}))
        form.Button_SelectClick(Nothing, EventArgs.Empty)

        Assert.Equal(102, form.P_my_CheckedSheetSET.Cast(Of Element).Single().Id.IntegerValue)
        Assert.Equal(0, form.P_my_CheckedViewSET.Size)
        Assert.True(form.RadioButton_5.Checked)

        ' Opened again and cancelled, the dialog leaves that choice as it was.
        form.Button_SelectClick(Nothing, EventArgs.Empty)
        Assert.Equal(102, form.P_my_CheckedSheetSET.Cast(Of Element).Single().Id.IntegerValue)
    End Sub

    <Fact>
    Public Sub DWG_file_name_is_built_from_the_settings_without_invalid_characters()
        Dim doc As Document = TestModel.Load()
        Dim settings As Array = welneVia.xmlRead_Parameter(False, 8)
        ' The name rule from settings 8 gives "A101-Plan" for sheet 102. Today is passed as the
        ' date argument.
        Assert.Equal("A101-Plan", welneVia.myFUNCTION_xmlParameterNameValue(1, settings, doc.Element(New ElementId(102)), Today))
        ' Settings 6 holds six values in column 1, rows 1 to 6, read here as strings.
        Assert.Equal({"1", "C:\welneVia_DWGexport", "DWG_2007", "4", "1", "1"}, Enumerable.Range(1, 6).Select(Function(i) CStr(welneVia.xmlRead_Parameter(False, 6)(i, 1))).ToArray())
    End Sub

    <Fact>
    Public Sub DWG_file_name_drops_the_quotes_of_a_parameter_value()
        Dim doc As Document = TestModel.Load()
        Dim sheet As Element = doc.Element(New ElementId(102))
        ' The sheet name gets embedded double quotes.
        sheet.LookupParameter("Sheet Name").Set("Plan ""B""")
        Dim settings As Array = welneVia.xmlRead_Parameter(False, 8)
        ' The module function drops both the quotes and the spaces, giving "A101-PlanB".
        Assert.Equal("A101-PlanB", welneVia.myFUNCTION_xmlParameterNameValue(1, settings, sheet, Today))
        ' The private function of the same name in DWG_Export keeps the spaces around the
        ' separator and gives "A101 - Plan B", so the two differ.
        Assert.Equal("A101 - Plan B", Call_(New welneVia.DWG_Export, GetType(welneVia.DWG_Export), "myFUNCTION_xmlParameterNameValue", 1, settings, sheet, Today))
    End Sub

End Class
