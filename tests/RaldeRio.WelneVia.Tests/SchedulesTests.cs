/*
 * Tests the schedule import command on a stubbed model with a plan view, a door type, doors 300
 * and 301 marked D1 and D2, and door schedule 500. Each test first writes an xlsx workbook next to
 * the model and queues the file dialog's answer with Choose. It then runs
 * WelneVia.CommandImportSchedule and reads the marks and log lines back. Choose must be called
 * before Models.Run so that the dialog the command opens finds its answer already registered.
 */
using System.IO;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using OfficeOpenXml;
using RevitStub;
using Xunit;

namespace RaldeRio.WelneVia.Tests
{
    [Collection("WelneVia.Application")]
    public class SchedulesTests
    {
        /// <summary>
        /// The schedule's three fields have ids 1, 2 and 3, the same numbers the workbook's first
        /// row puts after each heading. The first heading itself contains a slash, so
        /// "Mark/Label/1" holds two slashes.
        /// </summary>
        const string Doors = @"
            <element id='101' class='ViewPlan' category='OST_Views' name='Level 1' viewType='FloorPlan' />
            <element id='120' class='FamilySymbol' category='OST_Doors' name='900 x 2100' family='Single Door' />
            <element id='300' class='FamilyInstance' category='OST_Doors' name='900 x 2100' type='120'><p bip='ALL_MODEL_MARK' storage='String' value='D1' /></element>
            <element id='301' class='FamilyInstance' category='OST_Doors' name='900 x 2100' type='120'><p bip='ALL_MODEL_MARK' storage='String' value='D2' /></element>
            <element id='500' class='ViewSchedule' category='OST_Schedules' name='Doors' viewType='Schedule' scheduleCategory='OST_Doors'>
              <field id='1' heading='Mark/Label' param='ALL_MODEL_MARK' /><field id='2' heading='CS_SCHEDULEID' param='CS_SCHEDULEID' /><field id='3' heading='CS_SCHEDULETYPEID' param='CS_SCHEDULETYPEID' /></element>";

        /// <summary>Picks the file in the open dialog.</summary>
        static void Choose(string path) => Forms.Answer("DialogForm", f => { Forms.Set(f, "file", path); Forms.Set(f, "click", "Open"); });

        /// <summary>An exported workbook beside the model: hidden row 1 "heading/field id", then the schedule's body
        /// (headings, door 300 marked D1-new, then the given door), on each named sheet.</summary>
        static string Workbook(Document doc, object[] lastDoor, params string[] sheets)
        {
            // The workbook is always saved as doors.xlsx in the model's folder. All the named
            // sheets go into that single file.
            string xlsx = Path.Combine(Path.GetDirectoryName(doc.PathName), "doors.xlsx");
            using (var excel = new ExcelPackage(new FileInfo(xlsx)))
            {
                // Each sheet gets four rows: heading/id pairs, plain headings, door 300 with the
                // new mark "D1-new", and the caller's row. lastDoor needs at least three values,
                // because the loop reads indices 0 to 2.
                var rows = new[] { new object[] { "Mark/Label/1", "CS_SCHEDULEID/2", "CS_SCHEDULETYPEID/3" }, new object[] { "Mark/Label", "CS_SCHEDULEID", "CS_SCHEDULETYPEID" },
                                   new object[] { "D1-new", 300, 120 }, lastDoor };
                foreach (var name in sheets)
                {
                    var sheet = excel.Workbook.Worksheets.Add(name);
                    // EPPlus cells are 1-based, so rows[0] lands on worksheet row 1 and lastDoor
                    // on row 4.
                    for (int r = 0; r < rows.Length; r++) for (int c = 0; c < 3; c++) sheet.Cells[r + 1, c + 1].Value = rows[r][c];
                }
                excel.Save();
            }
            return xlsx;
        }

        [Fact]
        public void ImportSchedule_WritesTheEditedCellsOfAnExportedWorkbookBack_SkippingAnUnknownSchedule()
        {
            var doc = Models.Open(Doors);
            // The number before the dash in a sheet name matches the schedule's element id.
            // "500-Doors" is imported, while no element 999 exists, so that sheet must be logged
            // and the command must still succeed. Door 301 keeps its mark because its row repeats
            // "D2".
            Choose(Workbook(doc, new object[] { "D2", 301, 120 }, "500-Doors", "999-Gone"));
            Assert.Equal(Result.Succeeded, Models.Run("WelneVia.CommandImportSchedule", doc));
            Assert.Equal("D1-new", doc.GetElement(new ElementId(300)).get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString());
            Assert.Equal("D2", doc.GetElement(new ElementId(301)).get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString());
            Assert.Contains(Answers.Logged, l => l.Contains("999-Gone"));
        }

        [Fact]
        public void ImportSchedule_ARowThatCannotBeWritten_IsNamedToTheUser()
        {
            var doc = Models.Open(Doors);
            Choose(Workbook(doc, new object[] { "D9", 399, 120 }, "500-Doors"));   // door 399 was deleted since the export
            Assert.Equal(Result.Succeeded, Models.Run("WelneVia.CommandImportSchedule", doc));
            Assert.Equal("D1-new", doc.GetElement(new ElementId(300)).get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString());
            // The failing door was written on worksheet row 4, so the log line must pair the sheet
            // name with 4 and must not contain ": 2".
            Assert.Contains(Answers.Logged, l => l.Contains("500-Doors: 4") && !l.Contains(": 2"));
        }
    }
}
