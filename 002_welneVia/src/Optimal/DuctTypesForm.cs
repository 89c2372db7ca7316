/*
 * Lets the user pick a piping or duct system in the open Revit document and see one grid row per
 * distinct element type and calculated size in it. Per row, the user can apply insulation, remove
 * it, or save and load the choices. initForm fills the system combo box. Each selection change
 * rebuilds the grid's DataTable and its insulation-type choices, and records in isDuctSystem which
 * kind of system is shown. The create and remove handlers read that flag, walk the system's
 * network and Elements again inside a Revit transaction, and match elements back to rows by type
 * id and size string. Save and load use a semicolon-separated text file keyed by type id and size.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Plumbing;
using Autodesk.Revit.DB.Mechanical;
using System.Text.RegularExpressions;
using System.IO;
using System.Data;


namespace Optimal
{
    public partial class DuctTypesForm : System.Windows.Forms.Form
    {
        public event EventHandler selectElement;
        /// <summary>
        /// Set by cmbSystem_SelectedIndexChanged and read by the create and remove handlers. If the
        /// selected item is neither a MechanicalSystem nor a PipingSystem, it keeps its previous
        /// value, which starts as false (piping).
        /// </summary>
        Boolean isDuctSystem;

        public UIApplication uiApp;
        public UIDocument uidoc;
        /// <summary>
        /// The model that every query, transaction, insulation create and delete in this form works
        /// on; it must be assigned before initForm is called.
        /// </summary>
        public Document document;
        public Autodesk.Revit.DB.View view;

        [System.Runtime.InteropServices.DllImport("user32.dll")]
        public static extern bool SetForegroundWindow(IntPtr hWnd);
        /// <summary>
        /// The form runs inside the host process, so the current process's main window handle is
        /// the host application's window, which is brought to the front.
        /// </summary>
        public void GiveFocusToRevit()
        {
            SetForegroundWindow(System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle);
        }

        /// <summary>
        /// The designer texts are replaced with localized strings looked up by key for the current
        /// culture.
        /// </summary>
        public DuctTypesForm()
        {
            InitializeComponent();
            this.Text = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi Nadpis", WelneVia.Application.currentCulture);
            label1.Text = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi VyberteSystem", WelneVia.Application.currentCulture);
            this.btnCreate.Text = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi Vytvorit", WelneVia.Application.currentCulture);
            this.button1.Text = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi Smazat", WelneVia.Application.currentCulture);
            this.btnLoad.Text = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi Nahrat", WelneVia.Application.currentCulture);
            this.btnSave.Text = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi Ulozit", WelneVia.Application.currentCulture);

            // Columns are addressed by position, so these indexes depend on the designer's column
            // order: ID, Type, Name, Diameter, Izolace, Tloustka (index 0, the hidden ID, keeps
            // its header).
            this.dataGridView1.Columns[1].HeaderText = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi grid0", WelneVia.Application.currentCulture);
            this.dataGridView1.Columns[2].HeaderText = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi grid1", WelneVia.Application.currentCulture);
            this.dataGridView1.Columns[3].HeaderText = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi grid2", WelneVia.Application.currentCulture);
            this.dataGridView1.Columns[4].HeaderText = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi grid3", WelneVia.Application.currentCulture);
            // The thickness header carries the unit name, which tells the user in which unit to
            // type the value that the create handler later passes through getFeet.
            this.dataGridView1.Columns[5].HeaderText = WelneVia.Application.LocalizationManager.GetString("IzolacePotrubi grid4", WelneVia.Application.currentCulture) + " ( " + WelneVia.Application.Unit + " )";
            this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(DuctTypesForm_HelpButtonClicked);
            // MouseLeave is also raised when the cursor moves from the form onto one of its
            // controls, so each top-level control is hooked too, and the handler decides from the
            // cursor position.
            this.MouseLeave += new EventHandler(onMouseLeave);
            foreach (Control cont in this.Controls)
                cont.MouseLeave += new EventHandler(onMouseLeave);

        }
        
               

        private void DuctTypesForm_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // The help URL is opened with a fragment that selects this form's section.
            System.Diagnostics.Process.Start(WelneVia.Application.HelpURL + "#InsulationDuct");
            // The page is the help, so the form does not also enter its question-mark mode.
            e.Cancel = true;
        }

        void onMouseLeave(object sender, EventArgs e)
        {
            // Focus goes back to the host window only when the cursor is outside the form's client
            // area; moving between the form's own controls leaves focus where it is.
            if (!this.ClientRectangle.Contains(this.PointToClient(Cursor.Position)))
                GiveFocusToRevit();
        }

        /// <summary>
        /// Collects every MEP system in the document, keeps only piping and mechanical (duct)
        /// systems, and binds them sorted by name. Binding a non-empty list makes the combo box
        /// select its first item, which raises SelectedIndexChanged and builds the grid for that
        /// system.
        /// </summary>
        public void initForm()
        {
            ElementClassFilter filter = new ElementClassFilter(typeof(MEPSystem));
            FilteredElementCollector collector = new FilteredElementCollector(document);
            List<MEPSystem> systems = collector.WherePasses(filter).OfType<MEPSystem>().Where(p => p is PipingSystem || p is MechanicalSystem).ToList();
            cmbSystem.DataSource = systems.OrderBy(p => p.Name).ToList();
            cmbSystem.DisplayMember = "Name";
        }

        /// <summary>
        /// Checks every row rather than stopping at the first bad one, so each invalid row gets its
        /// own error text. Cells[4] is the insulation type and Cells[5] the thickness.
        /// </summary>
        public bool validateGrid()
        {
            Boolean Valid = true;
            foreach (DataGridViewRow row in dataGridView1.Rows)
            {
                Object insulationType = row.Cells[4].Value;
                if (insulationType == null)
                {
                    Valid = false;
                    row.ErrorText = "Vyberte prosím typ izolace";
                }

                double thickness = 0.0d;
                // Thickness cells bound to the DataTable start as DBNull, whose ToString is empty,
                // so an untouched row fails here. If both checks fail, the thickness message
                // overwrites the insulation message in ErrorText.
                if (!Double.TryParse(row.Cells[5].Value.ToString(), out thickness))
                {
                    Valid = false;
                    row.ErrorText = "Zadejte prosím tlouštku izolace";
                }
            }
            return Valid;
        }


        /// <summary>
        /// Replaces the insulation on one duct element: any insulation already hosted by the
        /// element is deleted, then a new one is created with the chosen type and thickness. Any
        /// exception is swallowed, so a failing element is skipped and the caller's loop goes on.
        /// </summary>
        public void createDuctInsulation(ElementId toTagId, ElementId selectedInsulationId, double tloustka)
        {
            try
            {
                List<ElementId> existingIsolationIds = InsulationLiningBase.GetInsulationIds(document, toTagId).ToList();
                // Deleting first means a second call for the same element leaves one insulation,
                // not two. If Create then throws, the delete still stands, because the exception
                // is caught here and the caller's transaction is committed.
                document.Delete(existingIsolationIds);
                DuctInsulation.Create(document, toTagId, selectedInsulationId, tloustka);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Same delete-then-create replacement as createDuctInsulation, but for pipes and fittings,
        /// with the same silent skip on any exception.
        /// </summary>
        public void createPipeInsulation(ElementId toTagId, ElementId selectedInsulationId, double tloustka)
        {
            try
            {
                List<ElementId> existingIsolationIds = InsulationLiningBase.GetInsulationIds(document, toTagId).ToList();
                document.Delete(existingIsolationIds);
                PipeInsulation.Create(document, toTagId, selectedInsulationId, tloustka);
            }
            catch
            {
            }
        }


        private void btnCreate_Click(object sender, EventArgs e)
        {
            // Every create and delete below runs inside this single transaction. The whole run
            // commits together as one undo step named "Izolace"; an exception rolls it back.
            using Transaction t = new Transaction(document, "Izolace");
            t.Start();

            int resultPipeInsulation = 0;
            int resultDuctInsulation = 0;
            int resultFamilyInsulation = 0;
            // Each grid row carries a type id (ID cell) and a size string (Diameter cell). Every
            // element of the selected system whose calculated size and type match that row gets
            // the row's insulation.
            if (isDuctSystem)
            {
                MechanicalSystem selectedSystem = cmbSystem.SelectedItem as MechanicalSystem;
                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    // The hidden ID column holds the element type's integer id as text, written by
                    // cmbSystem_SelectedIndexChanged.
                    ElementId eID = new ElementId(Int32.Parse(row.Cells["ID"].Value.ToString()));
                    string size = row.Cells[3].Value.ToString();
                    double Tloustka = 0;
                    Double.TryParse(row.Cells[5].Value.ToString(), out Tloustka);
                    // The thickness is converted with getFeet before use. An unparsable or empty
                    // cell leaves 0, and such a row is skipped by the check below.
                    Tloustka = WelneVia.Utils.getFeet(Tloustka);
                    ElementId selectedIzolaceId = null;
                    if (row.Cells["Izolace"].Value != null)
                        selectedIzolaceId = row.Cells["Izolace"].Value as ElementId;

                    // A row is only applied when it has both a non-zero thickness and a chosen
                    // insulation type; other rows are left as they are.
                    if (Tloustka == 0 || selectedIzolaceId == null)
                    {
                        continue;
                    }

                    // Both the duct network and the system's Elements set are scanned. An element
                    // found in both gets its insulation created twice, and the second call deletes
                    // the first one before creating its own.
                    foreach (Element elem in selectedSystem.DuctNetwork)
                    {
                        Parameter size_Param = elem.get_Parameter(BuiltInParameter.RBS_CALCULATED_SIZE);
                        if (size_Param != null)
                        {
                            // Ducts match on exact type id and on the exact calculated size string
                            // shown in the grid; elements without a calculated size parameter are
                            // passed over.
                            if (elem.GetTypeId() == eID && size_Param.AsString() == size)
                            {
                                createDuctInsulation(elem.Id, selectedIzolaceId, Tloustka);
                            }
                        }
                    }


                    foreach (Element elem in selectedSystem.Elements)
                    {
                        Parameter size_Param = elem.get_Parameter(BuiltInParameter.RBS_CALCULATED_SIZE);
                        if (size_Param != null)
                        {
                            if (elem.GetTypeId() == eID && size_Param.AsString() == size)
                            {
                                createDuctInsulation(elem.Id, selectedIzolaceId, Tloustka);
                            }
                        }
                    }
                }
            }
            else
            {
                PipingSystem selectedSystem = cmbSystem.SelectedItem as PipingSystem;
                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    ElementId eID = new ElementId(Int32.Parse(row.Cells["ID"].Value.ToString()));
                    // The type element of the row decides how fittings are matched: rows built
                    // from fittings carry a FamilySymbol id.
                    Element pipeElem = document.GetElement(eID);
                    string size = row.Cells[3].Value.ToString();
                    double Tloustka = 0;
                    Double.TryParse(row.Cells[5].Value.ToString(), out Tloustka);
                    Tloustka = WelneVia.Utils.getFeet(Tloustka);
                    ElementId selectedIzolaceId = null;
                    if (row.Cells["Izolace"].Value != null)
                        selectedIzolaceId = row.Cells["Izolace"].Value as ElementId;

                    if (Tloustka == 0 || selectedIzolaceId == null)
                    {
                        continue;
                    }

                    foreach (Element elem in selectedSystem.PipingNetwork)
                    {                        
                        Parameter size_Param = elem.get_Parameter(BuiltInParameter.RBS_CALCULATED_SIZE);
                        if (size_Param != null)
                        {
                            // Fitting rows were grouped by the largest integer in the size string,
                            // regardless of fitting type, so matching uses the same key. For
                            // example, "50x32" yields the numbers 50 and 32, maxValue is 50, and
                            // "50" equals the row's Diameter "50". Every fitting with that largest
                            // number is insulated, whatever its type.
                            if (pipeElem is FamilySymbol && elem is FamilyInstance)
                            {
                                double maxValue = 0;
                                Regex regex = new Regex(@"\d+");
                                var matchedNumbers = regex.Matches(size_Param.AsString());
                                foreach (Match m in matchedNumbers)
                                {
                                    double value = double.Parse(m.Value);
                                    if (value > maxValue)
                                        maxValue = value;
                                }
                                if (maxValue.ToString() == size)
                                {
                                    createPipeInsulation(elem.Id, selectedIzolaceId, Tloustka);
                                    resultPipeInsulation++;
                                }
                            }
                            else
                            {
                                // Pipes and other non-fitting elements, and fittings on rows whose
                                // type is not a FamilySymbol, must match the row's type id and
                                // exact size string.
                                if (elem.GetTypeId() == eID && size_Param.AsString() == size)
                                {
                                    createPipeInsulation(elem.Id, selectedIzolaceId, Tloustka);
                                    resultFamilyInsulation++;
                                }
                            }
                        }
                        else
                        {
                            resultDuctInsulation++;
                        }
                    }
                    // Same matching as above, repeated over the system's Elements set. Elements
                    // present in both sets are processed twice, each time replacing the insulation
                    // just made.
                    foreach (Element elem in selectedSystem.Elements)
                    {

                        
                        Parameter size_Param = elem.get_Parameter(BuiltInParameter.RBS_CALCULATED_SIZE);
                        if (size_Param != null)
                        {
                            if (pipeElem is FamilySymbol && elem is FamilyInstance)
                            {
                                double maxValue = 0;
                                Regex regex = new Regex(@"\d+");
                                var matchedNumbers = regex.Matches(size_Param.AsString());
                                foreach (Match m in matchedNumbers)
                                {
                                    double value = double.Parse(m.Value);
                                    if (value > maxValue)
                                        maxValue = value;
                                }
                                if (maxValue.ToString() == size)
                                {
                                    createPipeInsulation(elem.Id, selectedIzolaceId, Tloustka);
                                    resultPipeInsulation++;
                                }
                            }
                            else
                            {
                                if (elem.GetTypeId() == eID && size_Param.AsString() == size)
                                {
                                    createPipeInsulation(elem.Id, selectedIzolaceId, Tloustka);
                                    resultFamilyInsulation++;
                                }
                            }
                        }
                        else
                        {
                            resultDuctInsulation++;
                        }
                    }
                }
            }

            // Commits all creations and deletions of this run together.
            t.Commit();
        }

        /// <summary>
        /// Rebuilds the grid for the newly selected system: one row per distinct (type, size) among
        /// elements that have a calculated size, plus insulation-type choices of the matching kind.
        /// </summary>
        private void cmbSystem_SelectedIndexChanged(object sender, EventArgs e)
        {
            MEPSystem selectedSystem = cmbSystem.SelectedItem as MEPSystem;

            // Columns added without a type are string columns, so every value written below,
            // including the numeric MaxSize, is stored as text. The Izolace combo column has no
            // DataTable column and stays unbound.
            DataTable dt = new DataTable();
            dt.Columns.Add("ID");
            dt.Columns.Add("Type");
            dt.Columns.Add("Name");
            dt.Columns.Add("Diameter");
            dt.Columns.Add("Tloustka");

            if (selectedSystem as MechanicalSystem != null)
            {
                isDuctSystem = true;
            }
            if (selectedSystem as PipingSystem != null)
            {
                isDuctSystem = false;
            }

            if (isDuctSystem)
            {
                // Duct rows are deduplicated on the pair of type id and exact size string, across
                // the duct network and then the Elements set, so each pair appears once whichever
                // set it came from.
                List<TypesFind> typesFinded = new List<TypesFind>();
                foreach (Element elem in (selectedSystem as MechanicalSystem).DuctNetwork)
                {
                    ElementId eID = elem.GetTypeId();
                    Parameter size_Param = elem.get_Parameter(BuiltInParameter.RBS_CALCULATED_SIZE);

                    if (size_Param != null)
                    {
                        TypesFind f = new TypesFind();
                        f.typeID = eID.IntegerValue;
                        f.size = size_Param.AsString();
                        if(typesFinded .Where(p => p.size == f.size && p.typeID == f.typeID).ToList().Count == 0)
                        {
                            typesFinded.Add(f);
                        }                        
                        
                    }
                }
                foreach (Element elem in (selectedSystem as MechanicalSystem).Elements)
                {
                    ElementId eID = elem.GetTypeId();
                    Parameter size_Param = elem.get_Parameter(BuiltInParameter.RBS_CALCULATED_SIZE);

                    if (size_Param != null)
                    {
                        TypesFind f = new TypesFind();
                        f.typeID = eID.IntegerValue;
                        f.size = size_Param.AsString();
                        if (typesFinded.Where(p => p.size == f.size && p.typeID == f.typeID).ToList().Count == 0)
                        {
                            typesFinded.Add(f);
                        }

                    }
                }
                foreach (TypesFind currentItem in typesFinded)
                {
                    // The row's ID and Name come from the type element, not from an instance, so
                    // one row stands for every instance of that type at that size.
                    Element elem = document.GetElement(new ElementId(currentItem.typeID));
                    DataRow row = dt.NewRow();
                    row["ID"] = elem.Id.IntegerValue.ToString();
                    if (elem as FamilySymbol != null)
                    {
                        row["Type"] = elem.GetType().ToString().Remove(0, 18);
                    }
                    else
                    {
                        row["Type"] = elem.GetType().ToString().Remove(0, 29);
                    }
                    row["Name"] = elem.Name;
                    row["Diameter"] = currentItem.size;
                    dt.Rows.Add(row);
                }
            }
            else
            {
                
                List<TypesFind> finded = new List<TypesFind>();
                // For piping, fittings and other elements are grouped by different keys, kept
                // apart by the isFamilyInstance flag.
                List<Element> elemsP = (selectedSystem as PipingSystem).PipingNetwork.OfType<Element>().ToList();

                foreach (Element elem in elemsP)
                {
                    TypesFind ff;
                    Parameter size_Param = elem.get_Parameter(BuiltInParameter.RBS_CALCULATED_SIZE);
                    ElementId eID = elem.GetTypeId();
                    if (size_Param != null)
                    {

                        // Fittings are grouped only by the largest integer in their size string,
                        // across all fitting types. The first fitting seen decides the row's type
                        // id. For example, fittings sized "50x32" and "50" both reduce to 50 and
                        // share one row.
                        if (elem is FamilyInstance)
                        {
                            ff = new TypesFind();
                            ff.typeID = eID.IntegerValue;
                            ff.size = size_Param.AsString();
                            ff.isFamilyInstance = true;
                            double maxValue = 0;
                            Regex regex = new Regex(@"\d+");
                            var matchedNumbers = regex.Matches(ff.size);
                            foreach (Match m in matchedNumbers)
                            {
                                double value = double.Parse(m.Value);
                                if (value > maxValue)
                                    maxValue = value;
                            }
                            ff.MaxSize = maxValue;
                            if (finded.Where(p => p.MaxSize == ff.MaxSize && p.isFamilyInstance == true).ToList().Count == 0)
                            {
                                finded.Add(ff);
                            }                            
                        }
                        else
                        {
                            ff = new TypesFind();
                            ff.typeID = eID.IntegerValue;
                            ff.size = size_Param.AsString();
                            ff.isFamilyInstance = false;
                            double maxValue = 0;
                            Regex regex = new Regex(@"\d+");
                            var matchedNumbers = regex.Matches(ff.size);
                            foreach (Match m in matchedNumbers)
                            {
                                double value = double.Parse(m.Value);
                                if (value > maxValue)
                                    maxValue = value;
                            }
                            ff.MaxSize = maxValue;
                            // Non-fitting elements, such as pipes, are grouped by exact size
                            // string and type id, as ducts are.
                            if (finded.Where(p => p.size == ff.size && p.typeID == ff.typeID).ToList().Count == 0)
                            {
                                finded.Add(ff);
                            }
                        }
                        
                    }
                }

                // The Elements set is merged into the same list with the same grouping rules, so
                // entries already found in the piping network add no new rows.
                List<Element> elems = (selectedSystem as PipingSystem).Elements.OfType<Element>().ToList();

                foreach (Element elem in elems)
                {
                    ElementId eID = elem.GetTypeId();
                    Parameter size_Param = elem.get_Parameter(BuiltInParameter.RBS_CALCULATED_SIZE);

                    if (size_Param != null)
                    {
                        TypesFind ff;

                        if (elem is FamilyInstance)
                        {
                            ff = new TypesFind();
                            ff.typeID = eID.IntegerValue;
                            ff.size = size_Param.AsString();
                            ff.isFamilyInstance = true;
                            double maxValue = 0;
                            Regex regex = new Regex(@"\d+");
                            var matchedNumbers = regex.Matches(ff.size);
                            foreach (Match m in matchedNumbers)
                            {
                                double value = double.Parse(m.Value);
                                if (value > maxValue)
                                    maxValue = value;
                            }
                            ff.MaxSize = maxValue;
                            if (finded.Where(p => p.MaxSize == ff.MaxSize && p.isFamilyInstance == true).ToList().Count == 0)
                            {
                                finded.Add(ff);
                            }

                        }
                        else
                        {
                            ff = new TypesFind();
                            ff.typeID = eID.IntegerValue;
                            ff.size = size_Param.AsString();
                            ff.isFamilyInstance = false;
                            double maxValue = 0;
                            Regex regex = new Regex(@"\d+");
                            var matchedNumbers = regex.Matches(ff.size);
                            foreach (Match m in matchedNumbers)
                            {
                                double value = double.Parse(m.Value);
                                if (value > maxValue)
                                    maxValue = value;
                            }
                            ff.MaxSize = maxValue;
                            if (finded.Where(p => p.size == ff.size && p.typeID == ff.typeID).ToList().Count == 0)
                            {
                                finded.Add(ff);
                            }
                        }
                    }
                }
                foreach (TypesFind currentItem in finded)
                {
                    Element elem = document.GetElement(new ElementId(currentItem.typeID));
                    DataRow row = dt.NewRow();
                    row["ID"] = elem.Id.IntegerValue.ToString();
                    if (elem as FamilySymbol != null)
                    {
                        row["Type"] = elem.GetType().ToString().Remove(0, 18);
                    }
                    else
                    {
                        row["Type"] = elem.GetType().ToString().Remove(0, 27);
                    }
                    // Fitting rows show the reduced number (50 becomes "50" in the string column).
                    // This is the text that btnCreate_Click compares against maxValue.ToString()
                    // and that btnSave_Click writes out.
                    if (currentItem.isFamilyInstance)
                    {
                        row["Diameter"] = currentItem.MaxSize;
                    }
                    else
                    {
                        row["Diameter"] = currentItem.size;
                    }
                    
                    row["Name"] = elem.Name;                    
                    dt.Rows.Add(row);
                }
            }

            // Rebinding rebuilds the grid rows, so insulation and thickness choices made for the
            // previous system do not carry over.
            dataGridView1.DataSource = dt;

            DataGridViewComboBoxColumn comboFilter =
                (DataGridViewComboBoxColumn)dataGridView1.Columns["Izolace"];

            ElementClassFilter typePipeFilter = new ElementClassFilter(typeof(PipeInsulationType));
            ElementClassFilter typeDuctFilter = new ElementClassFilter(typeof(DuctInsulationType));
            LogicalOrFilter typeIsolationFilter = new LogicalOrFilter(typePipeFilter, typeDuctFilter);

            FilteredElementCollector collector = new FilteredElementCollector(document);
            List<Element> selectableElements = new List<Element>();

            if (isDuctSystem)
            {
                // Only duct insulation types are offered for a duct system and only pipe
                // insulation types for a piping system, so the chosen type fits the Create call
                // used for that kind.
                selectableElements = collector.WherePasses(typeDuctFilter).ToElements().ToList();
            }
            else
            {
                selectableElements = collector.WherePasses(typePipeFilter).ToElements().ToList();
            }
            comboFilter.DataSource = selectableElements;
            comboFilter.DisplayMember = "Name";
            // With ValueMember "Id", a cell's Value is the insulation type's ElementId. The create
            // and save handlers read it with "as ElementId", and the load handler sets a new
            // ElementId.
            comboFilter.ValueMember = "Id";
        }

        private void dataGridView1_CellValidating(object sender, DataGridViewCellValidatingEventArgs e)
        {
            string headerText = dataGridView1.Columns[e.ColumnIndex].HeaderText;
            

                if (!headerText.Equals("Tloušťka")) return;
            
                if (!headerText.Equals("Thickness")) return;
            
            string txt = e.FormattedValue.ToString();

            if (txt != "")
            {
                double res = 0;

                if (!Double.TryParse(txt, out res))
                {
                    dataGridView1.Rows[e.RowIndex].ErrorText =
                        WelneVia.Application.LocalizationManager.GetString("Error Number", WelneVia.Application.currentCulture);
                    e.Cancel = true;
                }
            }
        }

        /// <summary>
        /// Once editing of a cell ends, the row's error marker is cleared, whether it was set
        /// during validation or by validateGrid.
        /// </summary>
        private void dataGridView1_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            dataGridView1.Rows[e.RowIndex].ErrorText = String.Empty;
        }

        /// <summary>
        /// Writes one line per grid row as type id;size;insulation type id;thickness, for example
        /// "1234;50;5678;-1". The value -1 marks a missing insulation type or an empty thickness.
        /// </summary>
        private void btnSave_Click(object sender, EventArgs e)
        {
            SaveFileDialog saveFileDialog = new SaveFileDialog();
            saveFileDialog.Filter = "TXT file (*.txt)|*.txt";

            if (saveFileDialog.ShowDialog() == DialogResult.OK)
            {
                using (StreamWriter writetext = new StreamWriter(saveFileDialog.FileName,false, System.Text.Encoding.UTF8))
                {
                    foreach (DataGridViewRow row in dataGridView1.Rows)
                    {
                        string izolaceId = "-1";
                        if (row.Cells["Izolace"].Value != null)
                        {
                            izolaceId = (row.Cells["Izolace"].Value as ElementId).IntegerValue.ToString();
                        }
                        string Tloustka = "-1";
                        // An untouched thickness cell holds DBNull, whose text is empty, so the -1
                        // marker is kept.
                        if (row.Cells["Tloustka"].Value.ToString() != "")
                        {
                            Tloustka = row.Cells["Tloustka"].Value.ToString();
                        }
                        writetext.WriteLine(row.Cells["ID"].Value.ToString()+";"+row.Cells["Diameter"].Value.ToString()+";"+ izolaceId+";" + Tloustka);
                    }
                }
                
            }
        }

        /// <summary>
        /// Reads a file written by btnSave_Click and fills each grid row from the first saved line
        /// with the same type id and size text. Any parse failure or missing match ends the load
        /// silently, through the empty catch.
        /// </summary>
        private void btnLoad_Click(object sender, EventArgs e)
        {
            try
            {
                OpenFileDialog openFD = new OpenFileDialog();
                openFD.Filter = "TXT file (*.txt)|*.txt";
                if (openFD.ShowDialog() == DialogResult.OK)
                {
                    List<SavedValuesDuct> values = new List<SavedValuesDuct>();
                    string[] lines = System.IO.File.ReadAllLines(openFD.FileName, System.Text.Encoding.UTF8);
                    foreach (string line in lines)
                    {
                        // Each line must have at least four fields with integer id fields and a
                        // number parsable in the current culture. One bad line throws before any
                        // row is filled.
                        string[] splitted = line.Split(';');
                        SavedValuesDuct s = new SavedValuesDuct();
                        s.ElementID = Int32.Parse(splitted[0]);
                        s.size = splitted[1];
                        s.IzolaceID = Int32.Parse(splitted[2]);
                        s.Tloustka = Double.Parse(splitted[3]);
                        values.Add(s);
                    }
                    foreach (DataGridViewRow row in dataGridView1.Rows)
                    {
                        string size = row.Cells["Diameter"].Value.ToString();
                        int ID = Int32.Parse(row.Cells["ID"].Value.ToString());
                        // When no saved line matches a row, indexing the empty list throws. Rows
                        // already filled before it keep their loaded values and later rows are
                        // left unchanged.
                        SavedValuesDuct vals = values.Where(p => p.ElementID == ID && p.size == size).ToList()[0];
                        // The -1 markers written on save mean "nothing chosen", so those cells
                        // keep their current content.
                        if (vals.Tloustka != -1)
                        {
                            row.Cells["Tloustka"].Value = vals.Tloustka;
                        }
                        if (vals.IzolaceID != -1)
                        {
                            (row.Cells["Izolace"] as DataGridViewComboBoxCell).Value = new ElementId(vals.IzolaceID);
                        }
                    }
                }
            }
            catch
            {}

        }

        /// <summary>
        /// Removes every insulation hosted by any element of the selected system's network or
        /// Elements set, inside one "Izolace" transaction. Errors on a single element are swallowed
        /// so that the remaining elements are still cleared.
        /// </summary>
        private void button1_Click(object sender, EventArgs e)
        {
            Transaction t = new Transaction(document, "Izolace");
            t.Start();

            // The system kind again comes from isDuctSystem, so the cast matches the item the grid
            // was built from.
            if (isDuctSystem)
            {
                MechanicalSystem selectedSystem = cmbSystem.SelectedItem as MechanicalSystem;
                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    // The deletions here do not use the row, so every element is cleared once per
                    // grid row. Later passes find no insulation left and delete an empty list.
                    foreach (Element elem in selectedSystem.DuctNetwork)
                    {
                        try
                        {
                            List<ElementId> existingIsolationIds = InsulationLiningBase.GetInsulationIds(document, elem.Id).ToList();
                            document.Delete(existingIsolationIds);
                        }
                        catch
                        {
                        }
                    }
                    foreach (Element elem in selectedSystem.Elements)
                    {
                        try
                        {
                            List<ElementId> existingIsolationIds = InsulationLiningBase.GetInsulationIds(document, elem.Id).ToList();
                            document.Delete(existingIsolationIds);
                        }
                        catch
                        {
                        }
                    }              
                }
            }
            else
            {
                PipingSystem selectedSystem = cmbSystem.SelectedItem as PipingSystem;
                foreach (DataGridViewRow row in dataGridView1.Rows)
                {
                    ElementId eID = new ElementId(Int32.Parse(row.Cells["ID"].Value.ToString()));
                    foreach (Element elem in selectedSystem.PipingNetwork)
                    {
                        try
                        {
                            List<ElementId> existingIsolationIds = InsulationLiningBase.GetInsulationIds(document, elem.Id).ToList();
                            document.Delete(existingIsolationIds);
                        }
                        catch
                        {
                        }
                    }
                    foreach (Element elem in selectedSystem.Elements)
                    {
                        try
                        {
                            List<ElementId> existingIsolationIds = InsulationLiningBase.GetInsulationIds(document, elem.Id).ToList();
                            document.Delete(existingIsolationIds);
                        }
                        catch
                        {
                        }
                    }

                }
            }                       
            
            // Commits every deletion made above as one step.
            t.Commit();
        }

        private void dataGridView1_SelectionChanged(object sender, EventArgs e)
        {
        }

        private void rbtnElements_CheckedChanged(object sender, EventArgs e)
        {
            // Rebuilds the grid for the current selection. The handler never reads its sender or
            // arguments, so passing null is enough.
            cmbSystem_SelectedIndexChanged(null, null);
        }

        private void rbtnTypes_CheckedChanged(object sender, EventArgs e)
        {
            // Same rebuild as rbtnElements_CheckedChanged.
            cmbSystem_SelectedIndexChanged(null, null);
        }
    }

}
