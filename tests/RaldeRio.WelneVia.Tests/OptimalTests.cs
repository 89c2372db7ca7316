/*
 * Tests for the Optimal duct commands: insulating a system, placing marks along it and drawing
 * flow arrows at open duct ends. Model builds the document straight from the element text and sets
 * millimetres as the unit for typed lengths. Each test queues a form answer that fills fields and
 * presses buttons, then runs the command. Several tests press the create button, record what
 * appeared, then press button1 and check that the result is removed again, so creating and
 * removing are both covered by one run.
 */
using System;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.UI;
using RevitStub;
using Xunit;

namespace RaldeRio.WelneVia.Tests
{
    /// <summary>Optimal commands on a supply system of three joined ducts, 10 ft each, in a floor plan.</summary>
    [Collection("WelneVia.Application")]
    public class OptimalTests
    {
        /// <summary>
        /// Ducts 21, 22 and 23 run from x = 0 to 10, 10 to 25 and 25 to 35, which is 10, 15 and 10
        /// ft. System 11 lists only duct 21 as a member, and the conn entries join 21 to 22 and 22
        /// to 23.
        /// </summary>
        internal const string SupplySystem = @"<element id='1' class='ViewPlan' category='OST_Views' name='Plan' viewType='FloorPlan'/>
<element id='2' class='SketchPlane' view='1'/>
<element id='10' class='DuctType' name='Rect'/>
<element id='11' class='MechanicalSystem' name='SA 1' members='21'/>
<element id='21' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_CALCULATED_SIZE' value='200x100'/><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='0 0 0' to='10 0 0'/><conn i='1' to='22:0'/></element>
<element id='22' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_CALCULATED_SIZE' value='200x100'/><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='10 0 0' to='25 0 0'/><conn i='1' to='23:0'/></element>
<element id='23' class='Duct' category='OST_DuctCurves' type='10'><p bip='RBS_CALCULATED_SIZE' value='200x100'/><p bip='RBS_DUCT_SYSTEM_TYPE_PARAM' storage='ElementId' value='12'/><p bip='ALL_MODEL_MARK' value=''/><line from='25 0 0' to='35 0 0'/></element>
<element id='30' class='DuctInsulationType' name='Min 50'/>
<element id='40' class='FamilySymbol' category='OST_GenericAnnotation' name='Mark'/>";

        internal static Document Model(string elements)
        {
            // lengths typed in mm
            new global::WelneVia.Application().GetSettings();
            global::WelneVia.Application.Unit = "mm";
            Answers.Reset();
            // The document is read directly from the XML, without writing a file or starting the
            // add-in's handlers.
            return ModelFile.Read(XElement.Parse("<model>" + elements + "</model>"), Host.App);
        }
        /// <summary>Runs the add-in's command class by name, as the host does.</summary>
        internal static Result Run(string command, Document doc) =>
            Models.Run(command, doc);
        /// <summary>
        /// Each form is closed once its handler has pressed its buttons, which ends the command's
        /// dialog.
        /// </summary>
        static void Answer(string form, Action<Form> action) => Forms.Answer(form, f => { action(f); f.Close(); });

        /// <summary>Creates insulation from the grid's first row, then removes it: the ducts insulated in between.</summary>
        int Insulated(string thickness)
        {
            var doc = Model(SupplySystem);
            var ins = new System.Collections.Generic.List<DuctInsulation>();
            Answer("DuctTypesForm", f =>
            {
                var row = ((DataGridView)Forms.Find(f, "dataGridView1")).Rows[0];
                // Row 0 gets insulation type 30 and the typed thickness. That thickness is read in
                // mm, so "50" becomes 50 / 304.8 ft on each insulation.
                row.Cells["Izolace"].Value = new ElementId(30);
                row.Cells["Tloustka"].Value = thickness;
                Forms.Set(f, "click", "btnCreate");
                // The insulation is captured between create and remove, because none remains after
                // button1.
                ins.AddRange(doc.AllElements.OfType<DuctInsulation>());
                Forms.Set(f, "click", "button1");
            });
            Run("Optimal.CommandCreateIzolace", doc);
            Assert.Empty(doc.AllElements.OfType<DuctInsulation>());
            Assert.All(ins, i => Assert.Equal(50 / 304.8, i.Thickness, 6));
            // Distinct host ids show that no duct was insulated twice.
            Assert.Equal(ins.Count, ins.Select(i => i.HostId).Distinct().Count());
            return ins.Count;
        }

        [Fact]
        public void CreateIzolace_InsulatesEachDuctOfTheSystemOnceAndRemovesIt() => Assert.Equal(3, Insulated("50"));

        /// <summary>
        /// A thickness that isn't a number creates nothing, so the count is 0 and the thickness
        /// check has nothing to test.
        /// </summary>
        [Fact]
        public void CreateIzolace_ThicknessNotANumber_CreatesNothing() => Assert.Equal(0, Insulated("abc"));

        /// <summary>The supply system 5 ft in front of a section view that looks along +Y, with its sketch plane or none yet.</summary>
        static string InSection(bool sketchPlane) => SupplySystem.Replace("class='ViewPlan'", "class='ViewSection'").Replace("'FloorPlan'", "'Section'").Replace(" 0 0'", " 5 0'")
            .Replace("<element id='2' class='SketchPlane' view='1'/>", sketchPlane ? "<element id='2' class='SketchPlane' view='1' origin='0 5 0' normal='0 -1 0'/>" : "");

        [Theory]
        [InlineData("plan")]
        [InlineData("section")]
        [InlineData("section without sketch plane")]
        public void Annotate_PlacesSymbolsAlongTheSystemAndRemovesThem(string view)
        {
            // The section cases move the system to y = 5 in front of a section view. "section"
            // adds a sketch plane there facing -Y, and the third case drops element 2 altogether.
            var doc = Model(view == "plan" ? SupplySystem : InSection(view == "section"));
            // The view direction is set by hand: Z for the plan, -Y for the sections.
            doc.ActiveView.ViewDirection = view == "plan" ? XYZ.BasisZ : new XYZ(0, -1, 0);
            int placed = -1;
            Answer("AnnotationForm", f =>
            {
                Forms.Set(f, "txtVzdalenost", "1000");
                Forms.Set(f, "click", "btnCreate");
                // Marks are counted by the system id that RWData stored on each of them, which is
                // 11 for this system.
                placed = doc.AllElements.OfType<FamilyInstance>().Count(e => Optimal.RWData.ReadElementIDfromElement(e)?.IntegerValue == 11);
                Forms.Set(f, "click", "button1");
            });
            Run("Optimal.CommandAnnotate", doc);
            // every 1000 mm (3.28 ft) from the start of each duct: 4 + 5 + 4
            Assert.Equal(13, placed);
            // After button1, no family instance remains.
            Assert.Empty(doc.AllElements.OfType<FamilyInstance>());
        }

        [Theory]
        [InlineData("abc")]
        [InlineData("0")]
        public void Annotate_SpacingNotANumberOrZero_PlacesNothing(string spacing)
        {
            var doc = Model(SupplySystem);
            // Nothing presses button1 here, so anything placed would stay, and an empty model
            // shows that the bad spacing placed nothing.
            Answer("AnnotationForm", f => { Forms.Set(f, "txtVzdalenost", spacing); Forms.Set(f, "click", "btnCreate"); });
            Run("Optimal.CommandAnnotate", doc);
            Assert.Empty(doc.AllElements.OfType<FamilyInstance>());
        }

        /// <summary>A duct of 10 ft, 10 ft above the plan, drawn as a spline through points 2 ft apart; the flow runs along +X.</summary>
        [Theory]
        [InlineData(false)]
        [InlineData(true)]
        public void Annotate_SplineAboveThePlan_MarksEvery1000mmFacingTheFlow(bool drainage)
        {
            // This duct has no type and sits at z = 10, above the plan's level.
            var doc = Model(@"<element id='1' class='ViewPlan' category='OST_Views' name='Plan' viewType='FloorPlan'/>
<element id='2' class='SketchPlane' view='1'/>
<element id='11' class='MechanicalSystem' name='SA 1' members='21'/>
<element id='21' class='Duct' category='OST_DuctCurves'><line from='0 0 10' to='10 0 10'/></element>
<element id='40' class='FamilySymbol' category='OST_GenericAnnotation' name='Mark'/>");
            // The straight location is replaced by a Hermite spline through x = 0, 2, …, 10 at z =
            // 10, so the spacing is measured along a curve.
            doc.GetElement(new ElementId(21)).Location = new LocationCurve(HermiteSpline.Create(Enumerable.Range(0, 6).Select(i => new XYZ(2 * i, 0, 10)).ToList(), false));
            // Drainage mode draws arcs where symbols would otherwise be placed; the diameter box
            // is set to 100.
            Answer("AnnotationForm", f => { Forms.Set(f, "cbKanalizace", drainage.ToString()); Forms.Set(f, "txtPrumer", "100"); Forms.Set(f, "txtVzdalenost", "1000"); Forms.Set(f, "click", "btnCreate"); });
            Run("Optimal.CommandAnnotate", doc);
            // For an arc, the mark's position is the midpoint of its two end points. For a symbol,
            // it is the location point.
            var at = drainage ? doc.AllElements.OfType<DetailCurve>().Select(d => (Arc)((LocationCurve)d.Location).Curve).Select(a => (a.GetEndPoint(0) + a.GetEndPoint(1)) / 2).ToList()
                : doc.AllElements.OfType<FamilyInstance>().Select(i => ((LocationPoint)i.Location).Point).ToList();
            // 1000 mm is 3.281 ft, so on the 10 ft run the marks fall at x = 0, 3.281, 6.562 and
            // 9.843.
            Assert.Equal(new[] { 0, 3.281, 6.562, 9.843 }, at.Select(p => Math.Round(p.X, 3)).OrderBy(x => x));
            // the arcs open back along the flow, as on a straight run
            Assert.All(doc.AllElements.OfType<DetailCurve>().Select(d => (Arc)((LocationCurve)d.Location).Curve), a => Assert.True(a.Evaluate(0.5, true).X > a.GetEndPoint(0).X));
        }

        Line[] Arrows(string angle)
        {
            var doc = Model(SupplySystem);
            // The arrows are drawn for all systems in all views, with the typed angle.
            Answer("SmerProudeniForm", f => { Forms.Set(f, "cbAllSystems", "true"); Forms.Set(f, "cbAllViews", "true"); Forms.Set(f, "txtUhel", angle); Forms.Set(f, "click", "btnCreate"); });
            Run("Optimal.CommandKoncePotrubi", doc);
            return doc.AllElements.OfType<DetailCurve>().Select(d => (Line)((LocationCurve)d.Location).Curve).ToArray();
        }

        [Fact]
        public void KoncePotrubi_DrawsArrowsAtTheTwoOpenEnds()
        {
            var lines = Arrows("60");
            // Two lines start at each open end: the start of duct 21 at x = 0 and the end of duct
            // 23 at x = 35.
            Assert.Equal(new[] { 0.0, 0, 35, 35 }, lines.Select(l => l.GetEndPoint(0).X).OrderBy(x => x));
            // the flow runs along +X: each arrow opens backwards, 30 degrees either side
            Assert.All(lines, l => Assert.Equal(-Math.Cos(Math.PI / 6), l.Direction.X, 6));
            // The two lines at each end mirror each other across X, so their Y directions cancel
            // out.
            Assert.Equal(0, lines.Sum(l => l.Direction.Y), 6);
        }

        [Fact]
        public void KoncePotrubi_AngleNotANumber_DrawsNothing() => Assert.Empty(Arrows("abc"));
    }
}
