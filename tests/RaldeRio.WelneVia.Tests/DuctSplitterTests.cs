/*
 * Tests two duct commands on stub models. Splitter cuts a selected duct into pieces of a set
 * length joined by couplings. PopisKonce goes along the ducts and fittings connected to a picked
 * duct and writes a mark to each. Model and Run come from OptimalTests; selections, picks and form
 * answers are queued before Run, and results are read back as piece lengths in millimetres or as
 * Mark values.
 */
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.UI;
using RevitStub;
using Xunit;
using static RaldeRio.WelneVia.Tests.OptimalTests;

namespace RaldeRio.WelneVia.Tests
{
    [Collection("WelneVia.Application")]
    public class DuctSplitterTests
    {
        /// <summary>
        /// One floor plan and one straight duct 22.96587926509186 ft long, which is 7000 mm at
        /// 304.8 mm per foot, with an empty Mark.
        /// </summary>
        const string Duct7m = @"<element id='1' class='ViewPlan' category='OST_Views' name='Plan' viewType='FloorPlan'/>
<element id='21' class='Duct' category='OST_DuctCurves' name='Rect 200x100'><p bip='ALL_MODEL_MARK' value=''/><p name='Width' storage='Double' value='0.65617'/><p name='Height' storage='Double' value='0.32808'/><line from='0 0 0' to='22.96587926509186 0 0'/></element>";

        /// <summary>Splits the selected duct every 3000 mm with 100 mm couplings.</summary>
        static void Split(Document doc)
        {
            // Answers the two forms in the order they appear: a split length of 3000 mm, then a
            // coupling length of 100 mm.
            Forms.AnswerLine("SettingsForm | txtRectDelka=3000 | click=btnSplit");
            Forms.AnswerLine("SpojkaForm | txtSpojka=100 | click=btnSet");
            Run("DuctSplitter.Splitter", doc);
        }
        /// <summary>
        /// Piece lengths in mm, rounded to three places and sorted, so the check does not depend on
        /// which piece keeps the original id.
        /// </summary>
        static double[] PiecesMm(Document doc) => doc.AllElements.OfType<Duct>().Select(d => System.Math.Round(((LocationCurve)d.Location).Curve.Length * 304.8, 3)).OrderBy(l => l).ToArray();

        /// <summary>Numbers the run from duct 21: D-01, D-02, ...</summary>
        static Result Number(Document doc)
        {
            // Numbering starts from duct 21, picked here before the command runs.
            Answers.Pick(21);
            // Marks start at 1 with prefix "D-" and two-digit padding, giving D-01, D-02 and so
            // on.
            Forms.AnswerLine("PopisForm | txtIndex=1 | tbxPrefix=D- | numPadding=2 | click=btnSelect");
            return Run("DuctSplitter.PopisKonce", doc);
        }
        /// <summary>
        /// Reads ALL_MODEL_MARK of each id, in the order given.
        /// </summary>
        static string[] Marks(Document doc, params int[] ids) => ids.Select(i => doc.GetElement(new ElementId(i)).get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString()).ToArray();

        [Fact]
        public void Splitter_7mDuct_At3m_GivesThreePiecesAndTwoCouplings()
        {
            var doc = Model(Duct7m);
            Answers.Select(21);
            Split(doc);
            // 7000 mm at 3000 mm with 100 mm couplings: 3000 + 100 + 3000 + 100 leaves 800, so the
            // pieces are 800, 3000 and 3000.
            Assert.Equal(new[] { 800.0, 3000, 3000 }, PiecesMm(doc));
            var couplings = doc.AllElements.OfType<FamilyInstance>().ToList();
            // The couplings are the only family instances, and they are marked NCHM_1 and NCHM_2
            // in order.
            Assert.Equal(new[] { "NCHM_1", "NCHM_2" }, couplings.Select(c => c.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString()));
            // Each coupling has both connectors connected, one to each neighbouring piece.
            Assert.All(couplings, c => Assert.Equal(2, c.MEPModel.ConnectorManager.Connectors.OfType<Connector>().Count(k => k.IsConnected)));
        }

        [Fact]
        public void Splitter_TakeoffWithAnOpenBranch_StillSplits()
        {
            var doc = Model(Duct7m + "<element id='22' class='Duct' category='OST_DuctCurves'><line from='5 1 0' to='5 4 0'/></element>");
            // Adds a takeoff on duct 21 fed from duct 22's connector 0, then deletes duct 22 so
            // that the takeoff's branch is left unconnected.
            doc.Create.NewTakeoffFitting(((Duct)doc.GetElement(new ElementId(22))).ConnectorManager.Lookup(0), (Duct)doc.GetElement(new ElementId(21)));
            doc.Delete(new ElementId(22));
            Answers.Select(21);
            Split(doc);
            // The open branch does not stop the split: the lengths match those of the plain duct.
            Assert.Equal(new[] { 800.0, 3000, 3000 }, PiecesMm(doc));
        }

        [Fact]
        public void Splitter_NothingSelected_LeavesTheDuct()
        {
            var doc = Model(Duct7m);
            Forms.AnswerLine("SettingsForm | txtRectDelka=3000 | click=btnSplit");
            Run("DuctSplitter.Splitter", doc);
            // Only the settings form is answered and nothing was selected, so duct 21 remains the
            // only duct and keeps its id.
            Assert.Equal(21, doc.AllElements.OfType<Duct>().Single().Id.IntegerValue);
        }

        /// <summary>Ducts of 10, 15 and 10 ft joined by two fittings 1 ft wide, 2 and 3 ft deep in the plan.</summary>
        const string FittedRun = @"<element id='1' class='ViewPlan' category='OST_Views' name='Plan' viewType='FloorPlan'/>
<element id='21' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='0 0 0' to='10 0 0'/><conn i='1' to='50:0'/></element>
<element id='50' class='FamilyInstance' category='OST_DuctFitting'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><point at='10 0 0'/></element>
<element id='22' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='10 0 0' to='25 0 0'/><conn i='0' to='50:1'/><conn i='1' to='51:0'/></element>
<element id='51' class='FamilyInstance' category='OST_DuctFitting'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><point at='25 0 0'/></element>
<element id='23' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='25 0 0' to='35 0 0'/><conn i='0' to='51:1'/></element>";

        [Fact]
        public void PopisKonce_NumbersTheRunByTypeAndSize_EqualDuctsAlike_FittingsByWidthAndDepth()
        {
            var doc = Model(FittedRun);
            foreach (int i in new[] { 50, 51 })
            {
                var at = ((LocationPoint)doc.GetElement(new ElementId(i)).Location).Point;
                // Gives each fitting a box 1 ft wide in x. In y the box runs from 1 ft below its
                // point to i - 49 ft above it, so fitting 50 is 2 ft deep and fitting 51 is 3 ft.
                doc.GetElement(new ElementId(i)).SetBoundingBox(new BoundingBoxXYZ { Min = at - new XYZ(0.5, 1, 0), Max = at + new XYZ(0.5, i - 49, 1) });
            }
            Assert.Equal(Result.Succeeded, Number(doc));
            // Ducts 21 and 23 are both 10 ft of the same type and share D-01; duct 22 is 15 ft,
            // and the two fittings differ in depth, so each of these gets its own number.
            Assert.Equal(new[] { "D-01", "D-02", "D-03", "D-04", "D-01" }, Marks(doc, 21, 50, 22, 51, 23));
        }

        [Fact]
        public void PopisKonce_LoneDuct_GetsTheFirstNumber()
        {
            var doc = Model(@"<element id='1' class='ViewPlan' category='OST_Views' name='Plan' viewType='FloorPlan'/>
<element id='21' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='0 0 0' to='10 0 0'/></element>");
            // With no fittings and no neighbours, the single duct still gets the first mark.
            Number(doc);
            Assert.Equal("D-01", doc.GetElement(new ElementId(21)).get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString());
        }

        /// <summary>Ducts of 9 ft on three arms of a tee whose connectors are all 1 ft from its point.</summary>
        [Fact]
        public void PopisKonce_TeeWithEqualArms_NumbersEveryArm()
        {
            var doc = Model(@"<element id='1' class='ViewPlan' category='OST_Views' name='Plan' viewType='FloorPlan'/>
<element id='21' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='0 0 0' to='9 0 0'/><conn i='1' to='50:0'/></element>
<element id='50' class='FamilyInstance' category='OST_DuctFitting'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><point at='10 0 0'/></element>
<element id='22' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='11 0 0' to='20 0 0'/><conn i='0' to='50:1'/></element>
<element id='23' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='10 1 0' to='10 10 0'/><conn i='0' to='50:2'/></element>");
            // The tee's box spans 9 to 11 ft in x and -1 to 1 ft in y around its point (10, 0),
            // and the duct ends at x 9, x 11 and y 1 lie on that box.
            doc.GetElement(new ElementId(50)).SetBoundingBox(new BoundingBoxXYZ { Min = new XYZ(9, -1, 0), Max = new XYZ(11, 1, 1) });
            Number(doc);
            // All three arms are 9 ft of one type and share D-01; the tee gets D-02.
            Assert.Equal(new[] { "D-01", "D-02", "D-01", "D-01" }, Marks(doc, 21, 50, 22, 23));
        }

        [Fact]
        public void PopisKonce_NothingPicked_Fails()
        {
            var doc = Model(SupplySystem);
            // No pick is queued, so PopisKonce fails and every duct's Mark stays empty.
            Assert.Equal(Result.Failed, Run("DuctSplitter.PopisKonce", doc));
            Assert.All(doc.AllElements.OfType<Duct>(), d => Assert.Equal("", d.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString()));
        }
    }
}
