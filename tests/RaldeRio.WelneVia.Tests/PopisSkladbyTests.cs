/*
 * Tests for the wall composition label command and its updater, and for the roof area updater. The
 * command labels the picked wall with its layer materials and widths inside a detail group named
 * after the wall type and view. The updater redraws the label when the wall's type changes. The
 * roof test changes two roofs and checks that the one with a computed area is reset.
 */
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RevitStub;
using Xunit;
using Application = WelneVia.Application;

namespace RaldeRio.WelneVia.Tests
{
    [Collection("WelneVia.Application")]
    public class PopisSkladbyTests
    {
        /// <summary>
        /// Wall 200 of type Brick 300 runs 20 ft along X. Brick 200 shares the first two materials
        /// but has a thinner brick layer and no insulation.
        /// </summary>
        const string Walls = @"
            <element id='101' class='ViewPlan' category='OST_Views' name='Level 1' viewType='FloorPlan' />
            <element id='102' class='View3D' category='OST_Views' name='3D' viewType='ThreeD' />
            <element id='110' class='TextNoteType' category='OST_TextNotes' name='CS_Arial_2mm' />
            <element id='120' class='Material' name='Plaster' />
            <element id='121' class='Material' name='Brick' />
            <element id='122' class='Material' name='Insulation' />
            <element id='130' class='WallType' category='OST_Walls' name='Brick 300'><layer width='0.05' material='120' /><layer width='0.8' material='121' /><layer width='0.3' material='122' /></element>
            <element id='131' class='WallType' category='OST_Walls' name='Brick 200'><layer width='0.05' material='120' /><layer width='0.6' material='121' /></element>
            <element id='200' class='Wall' category='OST_Walls' name='Brick 300' type='130'><line from='0 0 0' to='20 0 0' /></element>";

        [Fact]
        public void Commands_LabelsThePickedWallWithItsLayers_TheUpdaterRelabelsItWhenTheWallChanges()
        {
            var doc = Models.Open(Walls);
            // The pick gives the wall and a point on it, halfway along at x = 10.
            Answers.Pick(new ElementId(200), new XYZ(10, 0, 0));
            Assert.Equal(Result.Succeeded, Models.Run("PopisSkladby.Commands", doc));

            var group = doc.AllElements.OfType<Group>().Single();
            Assert.Equal("CS Popis Skladby - Brick 300 - Level 1", group.GroupType.Name);
            Assert.Equal(Models.Label(new[] { "Plaster", "Brick", "Insulation" }, 0.05, 0.8, 0.3), Models.Notes(doc, 101));
            // Four detail lines are drawn along with the notes.
            Assert.Equal(4, doc.AllElements.OfType<DetailLine>().Count());

            // Changing the wall's type relabels it through the updater, but the group type keeps
            // the name from the first label.
            Models.Change(doc, () => doc.GetElement(new ElementId(200)).ChangeTypeId(new ElementId(131)));
            Assert.Equal("CS Popis Skladby - Brick 300 - Level 1", doc.AllElements.OfType<Group>().Single().GroupType.Name);
            // The notes now show only Brick 200's two layers.
            Assert.Equal(Models.Label(new[] { "Plaster", "Brick" }, 0.05, 0.6), Models.Notes(doc, 101));
        }

        [Fact]
        public void Commands_TwoWallsOfOneTypeInOneView_GetALabelEach()
        {
            // A second Brick 300 wall, 30 ft away along Y, in the same plan.
            var doc = Models.Open(Walls + "<element id='201' class='Wall' category='OST_Walls' name='Brick 300' type='130'><line from='0 30 0' to='20 30 0' /></element>");
            Answers.Pick(new ElementId(200), new XYZ(10, 0, 0));
            Assert.Equal(Result.Succeeded, Models.Run("PopisSkladby.Commands", doc));
            Answers.Pick(new ElementId(201), new XYZ(10, 30, 0));
            Assert.Equal(Result.Succeeded, Models.Run("PopisSkladby.Commands", doc));

            // The second label in the same view gets " (2)" appended, so the group type names stay
            // distinct.
            Assert.Equal(new[] { "CS Popis Skladby - Brick 300 - Level 1", "CS Popis Skladby - Brick 300 - Level 1 (2)" },
                doc.AllElements.OfType<Group>().Select(g => g.GroupType.Name).OrderBy(n => n));
        }

        [Fact]
        public void Commands_InA3DView_SaysSoAndLabelsNothing()
        {
            // With 3D view 102 active, the command still succeeds but logs the localized Msg2 and
            // draws no text.
            var doc = Models.Open(Walls, activeView: "102");
            Answers.Pick(new ElementId(200), new XYZ(10, 0, 0));
            Assert.Equal(Result.Succeeded, Models.Run("PopisSkladby.Commands", doc));
            Assert.Contains(Answers.Logged, l => l.Contains(Application.LocalizationManager.GetString("Popis skladby Msg2")));
            Assert.Empty(doc.AllElements.OfType<TextNote>());
        }
    }

    [Collection("WelneVia.Application")]
    public class PlochaStrechyUpdaterTests
    {
        [Fact]
        public void AChangedRoofLosesItsComputedArea_ARoofWithoutOneIsLeftAlone()
        {
            // Roof 400 has Area computed set to Yes and a total of 12.5, while canopy 401 has
            // neither parameter.
            var doc = Models.Open(@"<element id='400' class='FootPrintRoof' category='OST_Roofs' name='Roof'>
                <p name='Area computed' storage='String' value='Yes' /><p name='Total area' storage='Double' value='12.5' /><p bip='ALL_MODEL_MARK' storage='String' value='R1' /></element>
                <element id='401' class='FootPrintRoof' category='OST_Roofs' name='Canopy'><p bip='ALL_MODEL_MARK' storage='String' value='R3' /></element>");
            var roof = doc.GetElement(new ElementId(400));
            var canopy = doc.GetElement(new ElementId(401));
            // Both marks change in one transaction, so the updater sees both roofs.
            Models.Change(doc, () => { roof.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).Set("R2"); canopy.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).Set("R4"); });
            // The flag is reset to the localized No for the current culture, and the total to 0.
            Assert.Equal(Application.LocalizationManager.GetString("Ne", Application.currentCulture), roof.LookupParameter("Area computed").AsString());
            Assert.Equal(0, roof.LookupParameter("Total area").AsDouble());
        }
    }
}
