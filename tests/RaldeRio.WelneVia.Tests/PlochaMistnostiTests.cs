/*
 * Tests for the room area command and its room updater on the walls-and-rooms model.
 * RoomsModel.Open sets the add-in's culture and message resources to English before opening the
 * model, and can append extra elements to a temporary copy of the file. Computed registers the
 * room updater if it isn't registered yet, queues the pick of room 40 and the ticking of the first
 * opening in SelectOpenings, then runs the command. Each test therefore starts from a room whose
 * door niche has been added.
 */
using System.Globalization;
using System.Linq;
using System.Resources;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.UI;
using RevitStub;
using Xunit;

namespace RaldeRio.WelneVia.Tests
{
    /// <summary>The walls-and-rooms model (002_welneVia/examples/rooms.rvt.xml), opened as the host opens it, with the
    /// add-in's messages in English.</summary>
    internal static class RoomsModel
    {
        /// <summary>extra: more elements, added to a copy of the model.</summary>
        internal static Document Open(string extra = "")
        {
            // Culture and resources are static fields, so the Yes/No values and logged messages
            // are in English whatever culture the machine uses.
            global::WelneVia.Application.currentCulture = new CultureInfo("en-US");
            global::WelneVia.Application.LocalizationManager = new ResourceManager("WelneVia.Messages", typeof(global::WelneVia.Application).Assembly);
            Answers.Reset();
            string path = System.IO.Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "rooms.rvt.xml");
            // With no extra elements, the shared model file is opened as it is and never written
            // to.
            if (extra != "")
            {
                string copy = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "rooms-" + System.Guid.NewGuid() + ".rvt.xml");
                // The extra elements go just before the closing model tag of the copy.
                System.IO.File.WriteAllText(copy, System.IO.File.ReadAllText(path).Replace("</model>", extra + "</model>"));
                path = copy;
            }
            return Host.Open(path);
        }
        internal static Result Run(string command, Document doc, out string message) =>
            Models.Run(command, doc, out message);
        /// <summary>
        /// The result is null when the element has no parameter of that name.
        /// </summary>
        internal static string Text(Element e, string name) => e.LookupParameter(name)?.AsString();
    }

    [Collection("WelneVia.Application")]
    public class PlochaMistnostiTests
    {
        /// <summary>
        /// RoomUpdater is created through reflection with the host's add-in id. This one instance
        /// serves the whole class, so its id stays the same across tests.
        /// </summary>
        static readonly IUpdater roomUpdater = (IUpdater)System.Activator.CreateInstance(typeof(PlochaMistnosti.Command).Assembly.GetType("PlochaMistnosti.RoomUpdater"), Host.App.ActiveAddInId);

        /// <summary>Picks the room with the door niche and ticks the niche in SelectOpenings; the room's area is registered
        /// as the add-in registers it for each document.</summary>
        static Document Computed(out Room room, out Result result, System.Action<Document> before = null)
        {
            var doc = RoomsModel.Open();
            // Registration outlasts a single test, so it is checked before the updater is
            // registered.
            if (!UpdaterRegistry.IsUpdaterRegistered(roomUpdater.GetUpdaterId())) UpdaterRegistry.RegisterUpdater(roomUpdater, true);
            // before runs after registration and before the pick, so a test can change the model
            // first.
            before?.Invoke(doc);
            room = (Room)doc.GetElement(new ElementId(40));
            Answers.Pick(40);
            // Ticking the first item in cbList and pressing Select adds that opening to the room.
            Forms.Answer("SelectOpenings", f => { ((CheckedListBox)Forms.Find(f, "cbList")).SetItemChecked(0, true); Forms.Set(f, "click", "btnSelect"); });
            result = RoomsModel.Run("PlochaMistnosti.Command", doc, out _);
            return doc;
        }

        [Fact]
        public void Command_AddsTheDoorNicheToTheRoomArea_DrawsItsBoundaryAndArea()
        {
            var doc = Computed(out var room, out var result);
            Assert.Equal(Result.Succeeded, result);
            // 9 x 9 ft room, the door 3 ft wide, its panel 0.4 ft behind the room's face
            Assert.Equal(82.2, room.LookupParameter("Total area").AsDouble(), 3);
            Assert.Equal("Yes", RoomsModel.Text(room, "Area computed"));
            var area = doc.AllElements.OfType<Area>().Single();
            // The new Area element has the same 82.2 and the room's number, 101.
            Assert.Equal(82.2, area.Area, 6);
            Assert.Equal("101", area.Number);
            // Eight boundary model curves are drawn in view 7.
            Assert.Equal(8, doc.AllElements.OfType<ModelCurve>().Count(c => c.OwnerViewId == new ElementId(7)));
        }

        [Fact]
        public void Command_DoorNicheStillNamingADeletedRoom_IsTickedAndAdded()
        {
            var doc = Computed(out var room, out var result, d =>
            {
                Models.Change(d, () =>
                {
                    // The niche's data is stored as naming room 41, which is deleted in the same
                    // transaction, so the niche refers to a room that no longer exists.
                    PlochaMistnosti.RWData.StoreDataInModelCurve(new ElementId(41), d.GetElement(new ElementId(20)));
                    d.Delete(new ElementId(41));
                });
            });
            Assert.Equal(Result.Succeeded, result);
            // The stale reference does not stop the niche from being added, and the total is still
            // 82.2.
            Assert.Equal(82.2, room.LookupParameter("Total area").AsDouble(), 3);
        }

        [Fact]
        public void Command_RoomAlreadyComputed_AnsweredNo_ChangesNothing()
        {
            var doc = Computed(out _, out _);
            Answers.Pick(40);
            // Answering No when room 40 is already computed cancels the command, so no second Area
            // is made.
            Answers.Dialog(TaskDialogResult.No);
            Assert.Equal(Result.Cancelled, RoomsModel.Run("PlochaMistnosti.Command", doc, out _));
            Assert.Single(doc.AllElements.OfType<Area>());
        }

        [Fact]
        public void RoomUpdater_ChangedRoom_IsMarkedStale_AndLosesItsBoundaryLines()
        {
            var doc = Computed(out var room, out _);
            // Changing the boundary inside a transaction triggers the room updater.
            Models.Change(doc, () => room.SetBoundary(new[] { new XYZ(0.5, 0.5, 0), new XYZ(8, 0.5, 0), new XYZ(8, 9.5, 0), new XYZ(0.5, 9.5, 0) }));
            Assert.Equal("No", RoomsModel.Text(room, "Area computed"));
            // The stale room's total area drops to 0 and its boundary lines are deleted.
            Assert.Equal(0, room.LookupParameter("Total area").AsDouble());
            Assert.Empty(doc.AllElements.OfType<ModelCurve>());
        }
    }
}
