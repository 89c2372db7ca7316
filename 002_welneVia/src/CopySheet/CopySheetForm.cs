/*
 * Lets the user pick existing Revit sheets in a grid and make a numbered copy of each one inside a
 * single transaction. The caller sets the public document fields and then calls initForm, which
 * fills the grid with the sheets and the title block combo column with title block types. On the
 * copy button, each checked row gets a new sheet with the chosen title block, aligned to the
 * original's title block. The new sheet also gets the original's writable parameters, a number
 * built from prefix, counter and suffix, duplicated views or re-placed legends, and the
 * non-revision schedules.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Plumbing;
using System.Diagnostics;

namespace CopySheet
{
    /// <summary>
    /// Formular copySheet
    /// </summary>
    public partial class CopySheetForm : System.Windows.Forms.Form
    {
        /// <summary>
        /// UI aplikace
        /// </summary>
        public UIApplication uiApp;
        /// <summary>
        /// Dokument aplikace
        /// </summary>
        public UIDocument uidoc;
        /// <summary>
        /// Dokument
        /// </summary>
        public Document document;
        /// <summary>
        /// pohled
        /// </summary>
        public Autodesk.Revit.DB.View view;
        /// <summary>
        /// Every title block type in the document, filled by initForm; its items become the combo
        /// column's choices.
        /// </summary>
        List<Element> titleBlockTypes;


        /// <summary>
        /// konstruktor formuláře
        /// </summary>
        public CopySheetForm()
        {

            // Labels, header texts and the window title below overwrite the designer texts with
            // localized strings for the current culture.
            InitializeComponent();
            // The error labels start hidden and are shown only by btnCopy_Click when validation
            // fails.
            lblErrorNum.Visible = false;
            lblErrorPrefixSheet.Visible = false;
            lblErrorPrefixView.Visible = false;
            //lokalizace
            this.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet HeadLine", WelneVia.Application.currentCulture);
            label1.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet Label1", WelneVia.Application.currentCulture);
            label4.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet label4", WelneVia.Application.currentCulture);
            label7.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet label7", WelneVia.Application.currentCulture);
            lblErrorPrefixView.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet lblErrorPrefixView", WelneVia.Application.currentCulture);
            label8.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet label8", WelneVia.Application.currentCulture);
            label2.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet label2", WelneVia.Application.currentCulture);
            label3.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet label3", WelneVia.Application.currentCulture);
            label5.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet label5", WelneVia.Application.currentCulture);
            lblErrorNum.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet lblErrorNum", WelneVia.Application.currentCulture);

            btnCopy.Text = WelneVia.Application.LocalizationManager.GetString("CopySheet btnCopy", WelneVia.Application.currentCulture);
            dgVykresy.Columns[0].HeaderText = WelneVia.Application.LocalizationManager.GetString("CopySheet grid0", WelneVia.Application.currentCulture);
            dgVykresy.Columns[1].HeaderText = WelneVia.Application.LocalizationManager.GetString("CopySheet grid1", WelneVia.Application.currentCulture);
            dgVykresy.Columns[2].HeaderText = WelneVia.Application.LocalizationManager.GetString("CopySheet grid2", WelneVia.Application.currentCulture);

            // The form's help button raises HelpButtonClicked instead of entering the usual help
            // mode, so this handler opens the help page.
            this.HelpButtonClicked += CopySheetForm_HelpButtonClicked;
            
        }

        private void CopySheetForm_HelpButtonClicked(object sender, CancelEventArgs e)
        {
            // Opens the help address with the CopySheet anchor appended, in whatever program the
            // system associates with it.
            Process.Start(WelneVia.Application.HelpURL + "#CopySheet");
        }

        /// <summary>
        /// inicializace comboboxů
        /// </summary>
        public void initForm()
        {
           //Rozpinsky

            System.Data.DataTable dtTitleBlocks = new System.Data.DataTable();
            // Columns added by name only are string columns, so IDs are kept as text and must
            // match the TitleBlockID values in the sheet table exactly.
            dtTitleBlocks.Columns.Add("ID");
            dtTitleBlocks.Columns.Add("name");

            FilteredElementCollector titleBlockCollector = new FilteredElementCollector(document);
            titleBlockCollector.OfCategory(BuiltInCategory.OST_TitleBlocks);
            titleBlockCollector.WhereElementIsElementType();
            // Only element types of the title block category are collected, so the combo offers
            // types, not placed instances.
            titleBlockTypes = titleBlockCollector.ToElements().ToList();
            foreach (Element e in titleBlockTypes)
            {
                DataRow row = dtTitleBlocks.NewRow();
                row["ID"] = e.Id.IntegerValue.ToString();
                // The displayed text is the element's name written twice with ": " between them.
                row["name"] = e.Name + ": " + e.Name;
                dtTitleBlocks.Rows.Add(row);
            }


            //vykresy
            ElementClassFilter filter = new ElementClassFilter(typeof(ViewSheet));
            FilteredElementCollector collector = new FilteredElementCollector(document);
            // document must be set before initForm runs, since every collector here reads from it.
            List<ViewSheet> sheets = collector.WherePasses(filter).ToElements().OfType<ViewSheet>().ToList();

            System.Data.DataTable dtSheets = new System.Data.DataTable();
            dtSheets.Columns.Add("ID");
            dtSheets.Columns.Add("Name");
            dtSheets.Columns.Add("TitleBlockID");
            // Rows are added in order of sheet name, so the grid lists sheets alphabetically.
            foreach (ViewSheet e in sheets.OrderBy(p => p.Name).ToList())
            {

                DataRow row = dtSheets.NewRow();
                // The integer is stored as text because the column is a string column;
                // btnCopy_Click later parses it back with int.Parse.
                row["ID"] = e.Id.IntegerValue;
                row["Name"] = e.Name;
                
                ElementClassFilter familyInstanceFilter = new ElementClassFilter(typeof(FamilyInstance));
                // Passing the sheet's id limits the collector to elements owned by that sheet
                // view.
                FilteredElementCollector familyInstanceCollector = new FilteredElementCollector(document, e.Id);
                List<Element> rozp = familyInstanceCollector.WherePasses(familyInstanceFilter).ToElements().ToList();
                // The first family instance found on the sheet is taken as its title block. A
                // sheet without any leaves TitleBlockID empty, so its combo cell shows nothing.
                if (rozp.Count > 0)
                {
                    // The value is the id of the instance's type, so it matches one ID in the
                    // title block table.
                    row["TitleBlockID"] = ((rozp[0] as FamilyInstance).Symbol).Id.IntegerValue.ToString();
                }
                dtSheets.Rows.Add(row);

            }
            // Binding fills the Name, TitleBlockID and ID columns through their DataPropertyName;
            // the Select column has no binding and stays empty until the user ticks it.
            dgVykresy.DataSource = dtSheets;

            //v gridu rozpiska
            DataGridViewComboBoxColumn cmbCell = (DataGridViewComboBoxColumn)dgVykresy.Columns["Rozpiska"];
            // ValueMember "ID" ties each cell's TitleBlockID value to a row in the title block
            // table, and DisplayMember shows that row's name.
            cmbCell.DataSource = dtTitleBlocks;
            cmbCell.DisplayMember = "name";
            cmbCell.ValueMember = "ID";
        }

        private void cmbSheet_SelectedIndexChanged(object sender, EventArgs e)
        {
         
           
        }

       
        
        

        private void btnCopy_Click(object sender, EventArgs e)
        {
            // An empty view prefix stops the copy before any transaction starts.
            if (txtPrefix.Text == "")
            {
                lblErrorPrefixView.Visible = true;
                return;
            }
            else
            {
                lblErrorPrefixView.Visible = false;
                lblErrorPrefixSheet.Visible = false;
                try
                {
                    // Parsed once only to check the text; input such as "12a" or an empty box
                    // shows the number error and returns with nothing changed.
                    int.Parse(txtSheetNum.Text);
                }
                catch
                {
                    lblErrorNum.Visible = true;
                    return;
                }
                // pocet is the number for the first copied sheet and is raised by one after each
                // sheet.
                int pocet = int.Parse(txtSheetNum.Text);
                // All selected sheets are made inside this one transaction. Nothing is kept unless
                // the loop finishes and reaches the commit; an exception rolls it back.
                using Transaction t = new Transaction(uidoc.Document, "typ podlahy");
                // Every model change below needs this open transaction.
                t.Start();

                // Rows are visited in grid order, so sheet numbers follow the order shown,
                // alphabetical unless the user re-sorted.
                foreach (DataGridViewRow row in dgVykresy.Rows)
                {
                    DataGridViewCheckBoxCell ck = row.Cells["Select"] as DataGridViewCheckBoxCell;
                    // A checkbox cell the user never touched holds null, so that row counts as
                    // unchecked.
                    if (ck.Value == null) {
                        continue;
                    }
                    else
                    {
                        if ((bool)ck.Value)
                        {
                            // The hidden ID column holds the original sheet's element id as text.
                            ViewSheet sheet = document.GetElement(new ElementId(int.Parse(row.Cells["ID"].Value.ToString()))) as ViewSheet;
                            DataGridViewComboBoxCell rozpiska = row.Cells["Rozpiska"] as DataGridViewComboBoxCell;

                            // A sheet without a title block leaves its combo cell empty, and its copy
                            // gets none either.
                            Element rozp = rozpiska.Value == null || rozpiska.Value.ToString() == "" ? null : document.GetElement(new ElementId(int.Parse(rozpiska.Value.ToString())));
                            // InvalidElementId asks Revit for a new sheet with no title block.
                            ViewSheet viewSheet = ViewSheet.Create(document, rozp == null ? ElementId.InvalidElementId : rozp.Id);
                            //zarovnám rozpisky k sobě

                            ElementClassFilter filtes = new ElementClassFilter(typeof(FamilyInstance));
                            FilteredElementCollector collectors = new FilteredElementCollector(document, viewSheet.Id);
                            // The first family instance on the new sheet is the title block just
                            // created, if one was created.
                            List<Element> rozps = collectors.WherePasses(filtes).ToElements().ToList();

                            ElementClassFilter filtes1 = new ElementClassFilter(typeof(FamilyInstance));
                            FilteredElementCollector collectors1 = new FilteredElementCollector(document, sheet.Id);
                            List<Element> rozps1 = collectors1.WherePasses(filtes1).ToElements().ToList();

                            if (rozps.Count > 0 && rozps1.Count>0)
                            {
                                //rozpiska na vykrese
                                FamilyInstance f_instance1 = rozps1[0] as FamilyInstance;
                                // Both bounding boxes are measured in their own sheet's
                                // coordinates.
                                BoundingBoxXYZ box1 = f_instance1.get_BoundingBox(sheet);

                                //rozpiska na kopii vykresu
                                FamilyInstance f_instance = rozps[0] as FamilyInstance;
                                BoundingBoxXYZ box = f_instance.get_BoundingBox(viewSheet);
                                // The first move puts the copy's box minimum at the origin and the
                                // second puts it at the original's minimum. For example, copy
                                // minimum (1,2) and original minimum (3,4) gives (0,0) then (3,4).
                                f_instance.Location.Move(box.Min.Negate());
                                f_instance.Location.Move(box1.Min);
                            }



                            // Copies parameter values from the original to the new sheet, matched
                            // by definition name.
                            foreach (Parameter p in sheet.Parameters)
                            {
                                if (p.IsReadOnly  )
                                {
                                    continue;
                                }

                                var def = p.Definition as InternalDefinition;
                                // The sheet number is skipped here because it must be unique; it
                                // is set from the counter below.
                                if (def.BuiltInParameter == BuiltInParameter.SHEET_NUMBER)
                                {
                                    continue;
                                }

                                Parameter pp = viewSheet.get_Parameter(p.Definition.Name);
                                if (pp  != null)
                                {
                                    if (pp.IsReadOnly)
                                    {
                                        continue;
                                    }
                                    // Each value is written with the getter that fits its storage
                                    // type; parameters of any other storage type are not copied.
                                    switch (p.StorageType)
                                    {
                                        case StorageType.Double:
                                            pp.Set(p.AsDouble());
                                            break;
                                        case StorageType.ElementId:
                                            pp.Set(p.AsElementId());
                                            break;
                                        case StorageType.Integer:
                                            pp.Set(p.AsInteger());
                                            break;
                                        case StorageType.String:
                                            pp.Set(p.AsString());
                                            break;
                                    }
                                   
                                }
                            }
                            Parameter pt = viewSheet.get_Parameter(BuiltInParameter.SHEET_NUMBER);
                            if(pt != null)
                            {
                                // Example: prefix "A-", counter 7 and suffix "x" give "A-7x"; the
                                // next checked sheet gets "A-8x".
                                pt.Set(txtSheetPrefix.Text +pocet.ToString()+ txtSheetSufix.Text);
                            }
                            


                            try
                            {
                                // A name or number Revit refuses, such as an existing sheet
                                // number, throws here. The dialog shows the message and the
                                // rollback discards every sheet made so far, and the form stays
                                // open.
                                viewSheet.Name = txtprefixSheet.Text + sheet.Name;
                                viewSheet.SheetNumber = txtSheetPrefix.Text + pocet.ToString() + txtSheetSufix.Text;
                            }
                            catch (Exception es)
                            {
                                TaskDialog.Show("Kopírovaní výkresu", es.Message);
                                t.RollBack();
                                return;

                            }




                            // Views are read from the original sheet; each is either placed again
                            // or duplicated and placed on the new sheet.
                            List<ElementId> viewportIds = sheet.GetAllViewports().ToList();

                            foreach(ElementId id in viewportIds)
                            {
                                var viewport = document.GetElement(id) as Viewport;
                                var placedView = document.GetElement(viewport.ViewId) as Autodesk.Revit.DB.View;
                                var circ_center = viewport.GetBoxCenter();
                                var circ_box = viewport.get_BoundingBox(sheet);
                                var circ_tr = new UV();

                                if (circ_box != null)
                                {
                                    var circv_tr = new XYZ(placedView.Outline.Max.U, placedView.Outline.Max.V, 0);
                                    // The offset between the viewport box's top-right corner and
                                    // the view outline's top-right corner is only the first
                                    // placement point; SetBoxCenter below moves the viewport to
                                    // the original's centre.
                                    circ_tr = new UV(circ_box.Max.X - circv_tr.X, circ_box.Max.Y - circv_tr.Y);
                                    

                                }
                                // Revit lets a legend appear on several sheets, so the legend
                                // itself is placed again rather than copied.
                                if (placedView.ViewType == ViewType.Legend)
                                {
                                    var newViewport = Viewport.Create(document, viewSheet.Id, placedView.Id, new XYZ());
                                    if (newViewport != null)
                                    {
                                        newViewport.SetBoxCenter(circ_center);
                                        ElementId idtype = viewport.GetTypeId();
                                        // Giving the new viewport the original's type keeps its
                                        // title and border style.
                                        if (idtype != null)
                                        {
                                            newViewport.ChangeTypeId(idtype);
                                        }
                                    }
                                        
                                }
                                else
                                {
                                    // Any other view can sit on only one sheet, so a duplicate
                                    // with its detailing is made and placed instead.
                                    var newId = placedView.Duplicate(ViewDuplicateOption.WithDetailing);
                                    var newView = document.GetElement(newId) as Autodesk.Revit.DB.View;

                                   // Strips the characters \ : { } [ ] | ; < > ? ` ~ from the name
                                   // before the prefix is added. For example "Level 1 {3D}" with
                                   // prefix "K-" becomes "K-Level 1 3D".
                                   string viewName=placedView.Name.Replace("\\","");
                                    viewName = viewName.Replace(":", "");
                                    viewName = viewName.Replace("{", "");
                                    viewName = viewName.Replace("}", "");
                                    viewName = viewName.Replace("[", "");
                                    viewName = viewName.Replace("]", "");
                                    viewName = viewName.Replace("|", "");
                                    viewName = viewName.Replace(";", "");
                                    viewName = viewName.Replace("<", "");
                                    viewName = viewName.Replace(">", "");
                                    viewName = viewName.Replace("?", "");
                                    viewName = viewName.Replace("`", "");
                                    viewName = viewName.Replace("~", "");
                                    try
                                    {
                                        // A name that already exists throws; the dialog and
                                        // rollback then undo the whole copy, as with the sheet
                                        // name above.
                                        newView.Name = txtPrefix.Text + viewName;
                                        var newViewport = Viewport.Create(document, viewSheet.Id, newView.Id, new XYZ(circ_tr.U, circ_tr.V, 0));
                                        newViewport.SetBoxCenter(circ_center);
                                        newViewport.ChangeTypeId(viewport.GetTypeId());
                                    }
                                    catch(Exception es)
                                    {
                                        TaskDialog.Show("Kopírovaní výkresu", es.Message);
                                        t.RollBack();
                                        return;

                                    }

                                }
                            }

                            //pridani schedule
                            ElementClassFilter scheduleFilter = new ElementClassFilter(typeof(ScheduleSheetInstance));
                            // Schedules placed on the original sheet are found as schedule sheet
                            // instances owned by that sheet.
                            FilteredElementCollector scheduleCollector = new FilteredElementCollector(document, sheet.Id);
                            List<ScheduleSheetInstance> lss = scheduleCollector.WherePasses(scheduleFilter).ToElements().OfType<ScheduleSheetInstance>().ToList();

                            foreach(ScheduleSheetInstance ss in lss)
                            {
                                var newSchedule = document.GetElement(ss.ScheduleId) as ViewSchedule;
                                // Revision schedules that belong to a title block are skipped,
                                // since the new sheet's title block brings its own.
                                if (newSchedule.IsTitleblockRevisionSchedule == false)
                                {
                                    // Each schedule is placed at the same point it has on the
                                    // original sheet.
                                    ScheduleSheetInstance.Create(document, viewSheet.Id, ss.ScheduleId, ss.Point);
                                }
                            }
                            
                            // Only sheets actually copied advance the counter, so numbers have no
                            // gaps for unchecked rows.
                            pocet = pocet + 1;
                        }
                    }

                }
                // Commit runs only after every checked row is done, then the form closes.
                t.Commit();
                Close();
            }
        }
    }
}
