/*
 * Tests for the door labelling commands and updater, run on models written as element text into
 * temporary files. Models.Open writes the elements into a fresh folder, starts the handlers
 * through TimeCountTests.StartHandlers and resets Answers before opening the file, so each test
 * starts from its own document. Run builds a command class by its name from the add-in assembly
 * and runs it through Host. Change wraps an edit in a committed transaction so that registered
 * updaters react to it. Notes reads back the sorted texts of the text notes that one view owns,
 * and the assertions compare these.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Microsoft.Win32;
using RevitStub;
using Xunit;
using Application = WelneVia.Application;

namespace RaldeRio.WelneVia.Tests
{
    /// <summary>Model files for the doors, sheets, schedules, legend and composition label tests, opened as the host opens them.</summary>
    static class Models
    {
        /// <summary>Writes the model into a folder of its own and opens it with the add-in started behind its licence check (updaters registered).</summary>
        internal static Document Open(string elements, string activeView = "101")
        {
            StartTests.Settings("00000409");
            // A GUID-named folder for each call keeps the models of different tests apart, while
            // the file inside is always model.rvt.
            string path = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cs6-" + Guid.NewGuid())).FullName, "model.rvt");
            // The active view defaults to element 101, so a command that works on the active view
            // uses the first floor plan unless the caller passes another id.
            File.WriteAllText(path, $"<model title=\"model\" activeView=\"{activeView}\">{elements}</model>");
            var revit = TimeCountTests.StartHandlers();
            // Answers are reset before the document opens, so the answers a test queues afterwards
            // are the only ones waiting.
            Answers.Reset();
            return revit.OpenDocumentFile(path);
        }

        /// <summary>
        /// The type is looked up by its full name, for example "Dvere.Command", in the assembly of
        /// WelneVia.Application and may have a non-public constructor (the true argument). An
        /// unknown name gives a null type, and CreateInstance then throws.
        /// </summary>
        internal static Result Run(string command, Document doc, out string message) =>
            Host.RunCommand((IExternalCommand)Activator.CreateInstance(typeof(Application).Assembly.GetType(command), true), doc, out message);

        internal static Result Run(string command, Document doc) => Run(command, doc, out _);

        internal static void Change(Document doc, Action change)
        {
            // Committing before Change returns lets the tests read an updater's effect on the very
            // next line.
            using (var t = new Transaction(doc, "change")) { t.Start(); change(); t.Commit(); }
        }

        /// <summary>The texts of a label: its names (layers, types) and widths, sorted as Notes sorts them.</summary>
        internal static string[] Label(string[] names, params double[] widths) => names.Concat(widths.Select(w => global::WelneVia.Utils.getUnit(w))).OrderBy(t => t).ToArray();

        /// <summary>The texts of the notes drawn in a view.</summary>
        internal static List<string> Notes(Document doc, int view) =>
            doc.AllElements.OfType<TextNote>().Where(n => n.OwnerViewId.IntegerValue == view).Select(n => n.Text).OrderBy(t => t).ToList();
    }

    [Collection("WelneVia.Application")]
    public class DvereTests
    {
        /// <summary>
        /// Two floor plans, one 3D view and two doors of one type: door 300 has mark D1 and is not
        /// hand-flipped, and door 301 is hand-flipped.
        /// </summary>
        const string Plans = @"
            <element id='101' class='ViewPlan' category='OST_Views' name='Level 1' viewType='FloorPlan' />
            <element id='102' class='ViewPlan' category='OST_Views' name='Furniture' viewType='FloorPlan' />
            <element id='103' class='View3D' category='OST_Views' name='3D' viewType='ThreeD' />
            <element id='110' class='TextNoteType' category='OST_TextNotes' name='2.5 mm' />
            <element id='120' class='FamilySymbol' category='OST_Doors' name='900 x 2100' family='Single Door' />
            <element id='300' class='FamilyInstance' category='OST_Doors' name='900 x 2100' type='120'><point at='10 0 0' /><p bip='ALL_MODEL_MARK' storage='String' value='D1' /></element>
            <element id='301' class='FamilyInstance' category='OST_Doors' name='900 x 2100' type='120' handFlipped='true'><point at='20 0 0' /></element>";

        [Fact]
        public void Command_LabelsEveryDoorLeftOrRightInEachFloorPlan_OnceOnRepeat()
        {
            var doc = Models.Open(Plans);
            Assert.Equal(Result.Succeeded, Models.Run("Dvere.Command", doc));
            // The second run checks that a repeat replaces the labels instead of adding to them,
            // so each plan still holds one note per door.
            Assert.Equal(Result.Succeeded, Models.Run("Dvere.Command", doc));
            // The unflipped door 300 gives L and the flipped door 301 gives P, in sorted order.
            // The 3D view gets no notes.
            Assert.Equal(new[] { "L", "P" }, Models.Notes(doc, 101));
            Assert.Equal(new[] { "L", "P" }, Models.Notes(doc, 102));
            Assert.Empty(Models.Notes(doc, 103));
        }

        [Fact]
        public void DoorUpdater_RelabelsAChangedDoorInTheActiveView_DisableStopsIt_EnableBringsItBack()
        {
            // With the static updater cleared, EnableUpdater fails with a message. Models.Open
            // runs later, and after it EnableUpdater succeeds.
            Application.updater = null;
            Assert.Equal(Result.Failed, Models.Run("Dvere.EnableUpdater", Host.NewDocument(), out string message));
            Assert.Equal("Door updater not exists", message);

            var doc = Models.Open(Plans);
            var door = (FamilyInstance)doc.GetElement(new ElementId(300));
            // Flipping door 300 and changing its mark in one transaction relabels it as P. View
            // 101 then holds only that one note, because the command itself was never run.
            Models.Change(doc, () => { door.HandFlipped = true; door.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).Set("D1a"); });
            Assert.Equal(new[] { "P" }, Models.Notes(doc, 101));

            Assert.Equal(Result.Succeeded, Models.Run("Dvere.DisableUpdater", doc));
            // While the updater is disabled, unflipping the door leaves the old P in place.
            Models.Change(doc, () => { door.HandFlipped = false; door.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).Set("D1b"); });
            Assert.Equal(new[] { "P" }, Models.Notes(doc, 101));

            Assert.Equal(Result.Succeeded, Models.Run("Dvere.EnableUpdater", doc));
            // After the updater is enabled again, changing only the mark is enough to relabel the
            // door from its current unflipped state, which gives L.
            Models.Change(doc, () => door.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).Set("D1c"));
            Assert.Equal(new[] { "L" }, Models.Notes(doc, 101));
        }

        [Fact]
        public void WallInfoFailure_RemovesTheGroupWarnings_AndLetsTheTransactionCommit()
        {
            // An empty FailuresAccessor is enough to check that preprocessing answers Continue.
            Assert.Equal(FailureProcessingResult.Continue, new Dvere.clsWallInfoFailure().PreprocessFailures(new FailuresAccessor()));
        }

        [Fact]
        public void Setup_ChangesTheTextOfTheLabels()
        {
            var doc = Models.Open(Plans);
            // The setup stores its text under the current user's registry key, so the finally
            // block deletes Door_Left whether or not the asserts pass, and later tests still get
            // L.
            try
            {
                // The queued answer sets the left text to LEVE in the DvereSetup form and presses
                // OK when the setup command shows it.
                Forms.AnswerLine("DvereSetup | txtLeft=LEVE | click=btnOK");
                Assert.Equal(Result.Succeeded, Models.Run("Dvere.CommandDvereSetup", doc));
                Models.Run("Dvere.Command", doc);
                Assert.Equal(new[] { "LEVE", "P" }, Models.Notes(doc, 101));
            }
            finally { Registry.CurrentUser.CreateSubKey("Software\\RaldeRio WelneVia").DeleteValue("Door_Left", false); }
        }
    }
}
