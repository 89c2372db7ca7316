/*
 * Tests for the floor legend command, which draws one sample for each chosen floor type in a
 * legend view, starting from a template detail group placed there. The Floors model holds one
 * legend, two floor types with layers, three floors and group 150, whose partition parameter names
 * type 130. Each test queues an answer for the ListOfFloors form, runs the command, then reads
 * back the groups, the text notes and the records that RWData keeps.
 */
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using LegendaPodlahy;
using RevitStub;
using Xunit;
using Application = WelneVia.Application;

namespace RaldeRio.WelneVia.Tests
{
    [Collection("WelneVia.Application")]
    public class LegendaPodlahyTests
    {
        /// <summary>
        /// Slab 200 (130) has a Screed layer over a Concrete layer, and Terrace (131) has one
        /// Screed layer. The two Terrace floors share one type, so the form lists two rows, not
        /// three.
        /// </summary>
        const string Floors = @"
            <element id='101' class='View' category='OST_Views' name='Legend 1' viewType='Legend' />
            <element id='110' class='TextNoteType' category='OST_TextNotes' name='CS_Arial_2mm'><p bip='TEXT_SIZE' storage='Double' value='0.00656' /></element>
            <element id='120' class='Material' name='Concrete' />
            <element id='121' class='Material' name='Screed' />
            <element id='130' class='FloorType' category='OST_Floors' name='Slab 200'><layer width='0.164' material='121' /><layer width='0.656' material='120' /></element>
            <element id='131' class='FloorType' category='OST_Floors' name='Terrace'><layer width='0.1' material='121' /></element>
            <element id='140' class='Floor' category='OST_Floors' name='Slab 200' type='130'><point at='0 0 0' /></element>
            <element id='141' class='Floor' category='OST_Floors' name='Terrace' type='131'><point at='30 0 0' /></element>
            <element id='142' class='Floor' category='OST_Floors' name='Terrace' type='131'><point at='60 0 0' /></element>
            <element id='150' class='Group' category='OST_IOSDetailGroups' name='Sample' view='101'><point at='5 5 0' /><p bip='ELEM_PARTITION_PARAM' storage='ElementId' value='130' /></element>";

        [Fact]
        public void CreateLegend_DrawsASampleWithNameAndLayersForEachChosenType_DeletingASampleClearsItsRecord()
        {
            var doc = Models.Open(Floors);
            // The row count is captured inside the form handler, because the grid exists only
            // while the form is shown.
            int rows = 0;
            Forms.Answer("ListOfFloors", f =>
            {
                var list = (ListOfFloors)f;
                rows = list.dataGridView.Rows.Count;
                foreach (DataGridViewRow row in list.dataGridView.Rows) row.Selected = true;
                // Selecting every row and pressing Generate chooses both floor types.
                Forms.Set(f, "click", "btnGenerate");
            });
            Assert.Equal(Result.Succeeded, Models.Run("LegendaPodlahy.CreateLegend", doc));

            Assert.Equal(2, rows);
            var samples = doc.AllElements.OfType<Group>().ToList();
            // There is one sample for each chosen type, and each names its type in the partition
            // parameter.
            Assert.Equal(new[] { 130, 131 }, samples.Select(g => g.get_Parameter(BuiltInParameter.ELEM_PARTITION_PARAM).AsElementId().IntegerValue).OrderBy(i => i));
            // The template group 150 itself is gone once the samples are drawn.
            Assert.Null(doc.GetElement(new ElementId(150)));
            // The expected notes are both type names, each layer's material (Screed twice, once
            // for each type) and the three widths as Utils.getUnit formats them.
            Assert.Equal(Models.Label(new[] { "Concrete", "Screed", "Screed", "Slab 200", "Terrace" }, 0.1, 0.164, 0.656), Models.Notes(doc, 101));
            // RWData reads the records back from the document, and every chosen floor is marked as
            // generated.
            var records = new RWData(doc).Read().describedFloors;
            Assert.All(records, r => Assert.True(r.isGenerated));

            // Deleting the Terrace sample in a transaction must clear its record, leaving
            // isGenerated false and no element id.
            Models.Change(doc, () => doc.Delete(new ElementId(records.Single(r => r.floorTypeID == 131).generatedElement.Value)));
            var terrace = new RWData(doc).Read().describedFloors.Single(r => r.floorTypeID == 131);
            Assert.False(terrace.isGenerated);
            Assert.Null(terrace.generatedElement);
        }

        [Fact]
        public void CreateLegend_OnMoreViews_DrawsEachViewFromItsOwnTemplate()
        {
            var doc = Models.Open(Floors);
            Forms.Answer("ListOfFloors", f =>
            {
                foreach (DataGridViewRow row in ((ListOfFloors)f).dataGridView.Rows) row.Selected = true;
                // In more-views mode, with "#0" given for the row and column boxes, each type goes
                // into its own legend.
                Forms.Set(f, "cbMoreViews", "true");
                Forms.Set(f, "cbRadky", "#0");
                Forms.Set(f, "cbSloupce", "#0");
                Forms.Set(f, "click", "btnGenerate");
            });
            Assert.Equal(Result.Succeeded, Models.Run("LegendaPodlahy.CreateLegend", doc));

            var legends = doc.AllElements.OfType<Autodesk.Revit.DB.View>().Where(v => v.ViewType == ViewType.Legend).ToList();
            // The original legend is kept and a second one, Legend 12, is added. Legend 1 keeps
            // Slab 200 and Legend 12 gets Terrace.
            Assert.Equal(new[] { "Legend 1", "Legend 12" }, legends.Select(v => v.Name));
            Assert.Equal(Models.Label(new[] { "Concrete", "Screed", "Slab 200" }, 0.164, 0.656), Models.Notes(doc, 101));
            Assert.Equal(Models.Label(new[] { "Screed", "Terrace" }, 0.1), Models.Notes(doc, legends[1].Id.IntegerValue));
        }

        [Fact]
        public void CreateLegend_InALegendWithoutATemplateGroup_SaysSoAndDrawsNothing()
        {
            // Changing the group's category to OST_Levels leaves the legend without a detail
            // group.
            var doc = Models.Open(Floors.Replace("OST_IOSDetailGroups", "OST_Levels"));
            Assert.Equal(Result.Succeeded, Models.Run("LegendaPodlahy.CreateLegend", doc));
            // The command still returns Succeeded, so the refusal shows only as the localized Msg2
            // text among the logged messages.
            Assert.Contains(Answers.Logged, l => l.Contains(Application.LocalizationManager.GetString("Legenda podlahy Msg2")));
            Assert.Empty(Models.Notes(doc, 101));
            // No file with the .cslp extension appears beside the model.
            Assert.False(File.Exists(doc.PathName + ".cslp"));
        }
    }
}
