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
        const string Duct7m = @"<element id='1' class='ViewPlan' category='OST_Views' name='Plan' viewType='FloorPlan'/>
<element id='21' class='Duct' category='OST_DuctCurves' name='Rect 200x100'><p bip='ALL_MODEL_MARK' value=''/><p name='Width' storage='Double' value='0.65617'/><p name='Height' storage='Double' value='0.32808'/><line from='0 0 0' to='22.96587926509186 0 0'/></element>";

        [Fact]
        public void Splitter_7mDuct_At3m_GivesThreePiecesAndTwoCouplings()
        {
            var doc = Model(Duct7m);
            Answers.Select(21);
            Forms.AnswerLine("SettingsForm | txtRectDelka=3000 | click=btnSplit");
            Forms.AnswerLine("SpojkaForm | txtSpojka=100 | click=btnSet");
            Run("DuctSplitter.Splitter", doc);
            var pieces = doc.AllElements.OfType<Duct>().Select(d => ((LocationCurve)d.Location).Curve.Length * 304.8).OrderBy(l => l).ToList();
            Assert.Equal(new[] { 800.0, 3000, 3000 }, pieces.Select(l => System.Math.Round(l, 3)));
            var couplings = doc.AllElements.OfType<FamilyInstance>().ToList();
            Assert.Equal(new[] { "NCHM_1", "NCHM_2" }, couplings.Select(c => c.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString()));
            Assert.All(couplings, c => Assert.Equal(2, c.MEPModel.ConnectorManager.Connectors.OfType<Connector>().Count(k => k.IsConnected)));
        }

        [Fact]
        public void Splitter_NothingSelected_LeavesTheDuct()
        {
            var doc = Model(Duct7m);
            Forms.AnswerLine("SettingsForm | txtRectDelka=3000 | click=btnSplit");
            Run("DuctSplitter.Splitter", doc);
            Assert.Equal(21, doc.AllElements.OfType<Duct>().Single().Id.IntegerValue);
        }

        [Fact]
        public void PopisKonce_NumbersTheRunByTypeAndLength()
        {
            var doc = Model(SupplySystem);
            Answers.Pick(21);
            Forms.AnswerLine("PopisForm | txtIndex=1 | tbxPrefix=D- | numPadding=2 | click=btnSelect");
            Assert.Equal(Result.Succeeded, Run("DuctSplitter.PopisKonce", doc));
            // ducts 21 and 23 are 10 ft long, 22 is 15 ft
            Assert.Equal(new[] { "D-01", "D-02", "D-01" }, new[] { 21, 22, 23 }.Select(i => doc.GetElement(new ElementId(i)).get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString()));
        }

        [Fact]
        public void PopisKonce_NothingPicked_Fails()
        {
            var doc = Model(SupplySystem);
            Assert.Equal(Result.Failed, Run("DuctSplitter.PopisKonce", doc));
            Assert.All(doc.AllElements.OfType<Duct>(), d => Assert.Equal("", d.get_Parameter(BuiltInParameter.ALL_MODEL_MARK).AsString()));
        }
    }
}
