using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RevitStub;
using Xunit;

namespace RaldeRio.WelneVia.Tests
{
    [Collection("WelneVia.Application")]
    public class DimensionTests
    {
        /// <summary>In the floor plan, picks the wall with the door and the wall parallel to it.</summary>
        static Document WallsPicked(string extra = "")
        {
            var doc = RoomsModel.Open(extra);
            doc.ActiveView = (View)doc.GetElement(new ElementId(6));
            Answers.Pick(10);                       // the wall with the door
            Answers.Pick(12); Answers.Finish();     // the wall parallel to it
            return doc;
        }

        /// <summary>Runs the command on the picked walls with the Setup form's defaults.</summary>
        static Result DimensionWalls(Document doc)
        {
            Answers.Point(new XYZ(5, 5, 0));        // the side to dimension: inside the rooms
            Forms.AnswerLine("Setup | click=_btnSet");
            return RoomsModel.Run("Dimension.DimensionWalls", doc, out _);
        }

        [Fact]
        public void DimensionWalls_TwoParallelWallsWithADoor_GiveOverallOpeningsAndWallStrings_AndADoorTag()
        {
            var doc = WallsPicked();
            Assert.Equal(Result.Succeeded, DimensionWalls(doc));

            var dims = doc.AllElements.OfType<Autodesk.Revit.DB.Dimension>().ToList();
            Assert.Equal(3, dims.Count);
            Assert.Equal(20, dims.Single(d => d.References.Size == 2).Value.Value, 6);
            // openings: the wall's ends and the door's jambs; walls: also the faces of the walls joined on that side
            Assert.Equal(new[] { 2, 4, 8 }, dims.Select(d => d.References.Size).OrderBy(n => n));
            Assert.Equal(new ElementId(20), doc.AllElements.OfType<IndependentTag>().Single().TaggedLocalElementId);
        }

        [Fact]
        public void DimensionWalls_WindowTypeWithoutThickness_IsTaggedBesideTheDoor()
        {
            var doc = WallsPicked(@"
                <element id='21' class='FamilySymbol' category='OST_Windows' name='1200 x 1500' family='Window'>
                  <p bip='DOOR_WIDTH' storage='Double' value='4' /><p bip='DOOR_HEIGHT' storage='Double' value='5' /></element>
                <element id='22' class='FamilyInstance' category='OST_Windows' name='1200 x 1500' type='21' level='1' host='10'><point at='15 0 3' /></element>
                <element id='23' class='Family' category='OST_WindowTags' name='CS_Popis_vysky_okna_parapetu' />
                <element id='24' class='FamilySymbol' category='OST_WindowTags' name='Sill' family='CS_Popis_vysky_okna_parapetu' />");
            Assert.Equal(Result.Succeeded, DimensionWalls(doc));
            Assert.Equal(3, doc.AllElements.OfType<Autodesk.Revit.DB.Dimension>().Count());
            Assert.Equal(new[] { 20, 22 }, doc.AllElements.OfType<IndependentTag>().Select(t => t.TaggedLocalElementId.IntegerValue).OrderBy(i => i));
        }

        [Fact]
        public void DimensionWalls_PointPickCancelled_FailsAndClosesItsTransaction()
        {
            var doc = WallsPicked();                // then Escape instead of a point
            Assert.Equal(Result.Failed, RoomsModel.Run("Dimension.DimensionWalls", doc, out _));
            Assert.DoesNotContain(Answers.Logged, l => l.Contains("left open"));
        }

        [Fact]
        public void DimensionWalls_CurvedWall_IsNotTaken()
        {
            var doc = RoomsModel.Open();
            Answers.Pick(16);
            Assert.Equal(Result.Failed, RoomsModel.Run("Dimension.DimensionWalls", doc, out var message));
            Assert.Equal("No wall was picked.", message);
            Assert.Empty(doc.AllElements.OfType<Autodesk.Revit.DB.Dimension>());
        }
    }
}
