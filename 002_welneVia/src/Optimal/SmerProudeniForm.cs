/*
 * Lets the user pick MEP systems and non-template floor-plan views from a Revit document and enter
 * a number, then hands those choices to whoever subscribes to generate. The caller assigns
 * document and then calls initForm, which sets localized texts and fills both checked lists.
 * Pressing the button checks that txtUhel parses as a number, passes the three controls to
 * generate handlers, and closes the form.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Autodesk.Revit.UI;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI.Selection;
using System.Windows;
using System.Windows.Interop;
using System.Resources;
using System.Windows.Controls;
using FamilyDownloaderPlugin;
using System.Reflection;

namespace Optimal
{
    public partial class SmerProudeniForm : System.Windows.Forms.Form
    {
        public Autodesk.Revit.UI.UIApplication uiApp;
        public Autodesk.Revit.UI.UIDocument uidoc;
        public Document document;
        public Autodesk.Revit.DB.View view;

        /// <summary>
        /// Raised with a sendItem as the sender and null event arguments, so handlers must cast the
        /// sender to read the selections.
        /// </summary>
        public event EventHandler generate;

        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.Label label2;
        private System.Windows.Forms.TextBox txtUhel;
        private System.Windows.Forms.Button btnCreate;
        private System.Windows.Forms.Label lblError;
        private System.Windows.Forms.CheckedListBox cbListSystem;
        private System.Windows.Forms.CheckedListBox cbListView;
        private System.Windows.Forms.Label label3;
        private System.Windows.Forms.CheckBox cbAllSystems;
        private System.Windows.Forms.CheckBox cbAllViews;

        public SmerProudeniForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// The document must be set before this runs, because both collectors query it. Each call
        /// adds another help handler, so call it once per form.
        /// </summary>
        public void initForm()
        {
            this.Text = WelneVia.Application.LocalizationManager.GetString("KoncePotrubi Nadpis", WelneVia.Application.currentCulture);
            label1.Text = WelneVia.Application.LocalizationManager.GetString("KoncePotrubi VyberteSystemy", WelneVia.Application.currentCulture);
            label3.Text = WelneVia.Application.LocalizationManager.GetString("KoncePotrubi VybertePohledy", WelneVia.Application.currentCulture);
            label2.Text = WelneVia.Application.LocalizationManager.GetString("KoncePotrubi UhelSipky", WelneVia.Application.currentCulture);
            lblError.Text = WelneVia.Application.LocalizationManager.GetString("Error Number", WelneVia.Application.currentCulture);
            btnCreate.Text = WelneVia.Application.LocalizationManager.GetString("KoncePotrubi Vytvorit", WelneVia.Application.currentCulture);


            ElementClassFilter filter = new ElementClassFilter(typeof(Autodesk.Revit.DB.MEPSystem));
            FilteredElementCollector collector = new FilteredElementCollector(document);

            // Sorted by name so the list order is stable. Since DataSource holds the MEPSystem
            // objects themselves, the checked items are those elements and not strings.
            List<Autodesk.Revit.DB.MEPSystem> elements = collector.WherePasses(filter).OfType<Autodesk.Revit.DB.MEPSystem>().ToList();
            cbListSystem.DataSource = elements.OrderBy(p => p.Name).ToList();
            cbListSystem.DisplayMember = "Name";

            filter = new ElementClassFilter(typeof(Autodesk.Revit.DB.View));
            collector = new FilteredElementCollector(document);

            // Only floor plans are listed; view templates are also FloorPlan views, so they are
            // excluded explicitly.
            List<Autodesk.Revit.DB.View> elementsView = collector.WherePasses(filter).OfType<Autodesk.Revit.DB.View>().Where(p => p.ViewType == ViewType.FloorPlan && p.IsTemplate == false).ToList();
            cbListView.DataSource = elementsView.OrderBy(p => p.Name).ToList();
            cbListView.DisplayMember = "Name";

            lblError.Visible = false;

            HelpButtonClicked += new System.ComponentModel.CancelEventHandler(SmerProudeniForm_HelpButtonClicked);
        }

        private void SmerProudeniForm_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            System.Diagnostics.Process.Start(WelneVia.Application.HelpURL + "#DirectionDuct");
            // The page is the help, so the form does not also enter its question-mark mode.
            e.Cancel = true;
        }

        private void btnCreate_Click(object sender, EventArgs e)
        {
            try
            {
                // The value is only checked and then discarded; handlers read the text box itself
                // from the item. Parsing uses the current culture, so for example "1.5" may fail
                // where the comma is the decimal separator.
                double d = double.Parse(txtUhel.Text);
            }
            catch
            {
                lblError.Visible = true;
                return;
            }
            lblError.Visible = false;

            sendItem item = new sendItem();
            item.cbListSystem = this.cbListSystem;
            item.cbListView = this.cbListView;
            item.txtUhel = this.txtUhel;
            // Handlers run synchronously before Close, so they can still read the controls'
            // checked state.
            if (generate != null) generate(item, null);

            this.Close();
        }

        /// <summary>
        /// Applies the box's state to every item, so clearing it also clears items that were
        /// checked one by one.
        /// </summary>
        private void cbAllViews_CheckedChanged(object sender, EventArgs e)
        {
            for (int i = 0; i < cbListView.Items.Count; i++)
            {
                cbListView.SetItemChecked(i, cbAllViews.Checked);
            }
        }

        private void cbAllSystems_CheckedChanged(object sender, EventArgs e)
        {
            for (int i = 0; i < cbListSystem.Items.Count; i++)
            {
                cbListSystem.SetItemChecked(i, cbAllSystems.Checked);
            }
        }
    }
}
