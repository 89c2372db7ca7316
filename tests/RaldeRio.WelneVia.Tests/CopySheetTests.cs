/*
 * Runs the CopySheet command on a small stub model and checks the sheets it adds. The form is
 * answered by a callback registered with Forms.Answer before Models.Run. That callback ticks rows,
 * fills the prefixes and start number, and clicks Copy. The copies are told apart from the model's
 * sheets by their ids, and each test checks numbering and naming, what is carried onto a copy, or
 * what invalid input leaves behind.
 */
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using RevitStub;
using Xunit;
using View = Autodesk.Revit.DB.View;

namespace RaldeRio.WelneVia.Tests
{
    [Collection("WelneVia.Application")]
    public class CopySheetTests
    {
        /// <summary>
        /// Three sheets: A101 Ground floor with a title block, a floor-plan viewport, a legend
        /// viewport, a schedule and a Drawn by value; A102 Details with nothing on it; A103 Roof
        /// with only a title block. All ids stay below 1000.
        /// </summary>
        const string Sheets = @"
            <element id='101' class='ViewPlan' category='OST_Views' name='Level 1' viewType='FloorPlan' />
            <element id='102' class='View' category='OST_Views' name='Legend 1' viewType='Legend' />
            <element id='103' class='ViewSchedule' category='OST_Schedules' name='Doors' viewType='Schedule' />
            <element id='110' class='FamilySymbol' category='OST_TitleBlocks' name='A3' family='A3 metric' />
            <element id='200' class='ViewSheet' category='OST_Sheets' name='Ground floor' viewType='DrawingSheet'>
              <p bip='SHEET_NUMBER' storage='String' value='A101' /><p name='Drawn by' storage='String' value='JN' /></element>
            <element id='201' class='FamilyInstance' category='OST_TitleBlocks' name='A3' type='110' view='200'><point at='1 1 0' /></element>
            <element id='202' class='Viewport' category='OST_Viewports' name='Level 1' view='200' viewId='101'><point at='1.2 0.8 0' /></element>
            <element id='203' class='Viewport' category='OST_Viewports' name='Legend 1' view='200' viewId='102'><point at='0.2 0.3 0' /></element>
            <element id='204' class='ScheduleSheetInstance' name='Doors' view='200' schedule='103'><point at='0.5 0.5 0' /></element>
            <element id='210' class='ViewSheet' category='OST_Sheets' name='Details' viewType='DrawingSheet'><p bip='SHEET_NUMBER' storage='String' value='A102' /></element>
            <element id='220' class='ViewSheet' category='OST_Sheets' name='Roof' viewType='DrawingSheet'><p bip='SHEET_NUMBER' storage='String' value='A103' /></element>
            <element id='221' class='FamilyInstance' category='OST_TitleBlocks' name='A3' type='110' view='220'><point at='1 1 0' /></element>";

        /// <summary>ticked: the Select cell of each row from the first, set as given.</summary>
        static void Fill(Form f, string viewPrefix, params bool[] ticked)
        {
            // As the assertions show, row 0 of the grid is Details and rows 1 and 2 are Ground
            // floor and Roof; only as many rows as values given are set.
            var grid = (DataGridView)Forms.Find(f, "dgVykresy");
            for (int r = 0; r < ticked.Length; r++) grid.Rows[r].Cells["Select"].Value = ticked[r];
            Forms.Set(f, "txtPrefix", viewPrefix);
            // Sheet names get "N " in front, and numbers are "B" followed by a count from 201, one
            // per copied sheet.
            Forms.Set(f, "txtprefixSheet", "N ");
            Forms.Set(f, "txtSheetPrefix", "B");
            Forms.Set(f, "txtSheetNum", "201");
            Forms.Set(f, "click", "btnCopy");
        }

        [Fact]
        public void CopySheet_CopiesTheTickedSheetsNumberedInOrder_WithTitleBlockParametersViewsAndSchedules()
        {
            var doc = Models.Open(Sheets);
            // Ticks Ground floor and Roof but not Details, with views prefixed "N-".
            Forms.Answer("CopySheetForm", f => Fill(f, "N-", false, true, true));
            Assert.Equal(Result.Succeeded, Models.Run("CopySheet.CopySheetCommand", doc));

            // The command's new elements are the ones with id 1000 or more; sorting by number
            // fixes their order.
            var copies = doc.AllElements.OfType<ViewSheet>().Where(s => s.Id.IntegerValue >= 1000).OrderBy(s => s.SheetNumber).ToList();
            // The two copies are numbered consecutively: B201 and B202.
            Assert.Equal(new[] { "B201", "B202" }, copies.Select(s => s.SheetNumber));
            Assert.Equal(new[] { "N Ground floor", "N Roof" }, copies.Select(s => s.Name));
            var first = copies[0];
            // Instance parameters of the source sheet, such as Drawn by, are carried over.
            Assert.Equal("JN", first.LookupParameter("Drawn by").AsString());
            var titleBlock = doc.AllElements.OfType<FamilyInstance>().Single(e => e.OwnerViewId == first.Id);
            // The copied title block sits at the same point as the source's, (1, 1, 0).
            Assert.True(((LocationPoint)titleBlock.Location).Point.IsAlmostEqualTo(new XYZ(1, 1, 0)));
            var views = first.GetAllViewports().Select(id => (Viewport)doc.GetElement(id)).Select(v => (View)doc.GetElement(v.ViewId)).Select(v => v.Name).OrderBy(n => n);
            // The floor plan is placed as a copy named with the view prefix, while the legend is
            // placed under its own name.
            Assert.Equal(new[] { "Legend 1", "N-Level 1" }, views);
            // The schedule is placed again on the copy, still referring to schedule 103 and not to
            // a duplicate.
            Assert.Single(doc.AllElements.OfType<ScheduleSheetInstance>(), s => s.OwnerViewId == first.Id && s.ScheduleId.IntegerValue == 103);
        }

        [Fact]
        public void CopySheet_ASheetWithoutATitleBlock_IsCopiedWithoutOne()
        {
            var doc = Models.Open(Sheets);
            Forms.Answer("CopySheetForm", f => Fill(f, "N-", true));
            Assert.Equal(Result.Succeeded, Models.Run("CopySheet.CopySheetCommand", doc));

            // Only Details is ticked, so exactly one copy is made, and it takes the first number,
            // B201.
            var copy = doc.AllElements.OfType<ViewSheet>().Single(s => s.Id.IntegerValue >= 1000);
            Assert.Equal("N Details", copy.Name);
            Assert.Equal("B201", copy.SheetNumber);
            // The copy owns no family instance, so no title block was added.
            Assert.DoesNotContain(doc.AllElements.OfType<FamilyInstance>(), e => e.OwnerViewId == copy.Id);
        }

        [Fact]
        public void CopySheet_WithoutAViewPrefix_ShowsTheErrorAndCopiesNothing()
        {
            var doc = Models.Open(Sheets);
            bool shown = false;
            // With an empty view prefix the form shows lblErrorPrefixView instead of copying; the
            // test records that and then closes the form itself.
            Forms.Answer("CopySheetForm", f => { Fill(f, "", false, true, true); shown = Forms.Find(f, "lblErrorPrefixView").Visible; f.Close(); });
            // Closing the form without copying still lets the command return Succeeded.
            Assert.Equal(Result.Succeeded, Models.Run("CopySheet.CopySheetCommand", doc));
            Assert.True(shown);
            // Only the three original sheets remain.
            Assert.Equal(3, doc.AllElements.OfType<ViewSheet>().Count());
        }
    }
}
