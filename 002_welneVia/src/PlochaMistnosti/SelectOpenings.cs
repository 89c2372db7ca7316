/*
 * Shows a dialog that lists a room's found openings, lets the user tick some, and hands the ticked
 * ones back through an event. The caller fills document, roomID, nalezenyOtvors and popsanyOtvory,
 * then calls init to build the rows. Each row starts with its 1-based position, which the select
 * and check handlers parse back into an index into nalezenyOtvors. Ticking warns when an opening
 * is tied to another room, Zoom renumbers the text notes in the view, and select fills
 * vybranyotvor and raises onSelect before closing.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;

using System.Runtime.Serialization.Formatters.Binary;
using WelneVia;
using System.Runtime.InteropServices;

namespace PlochaMistnosti
{
    public partial class SelectOpenings : System.Windows.Forms.Form
    {
        public Document document;
        public ElementId roomID;
        /// <summary>
        /// Row label i refers to nalezenyOtvors[i - 1], so this list must keep its order between
        /// init and the click handlers.
        /// </summary>
        public List<NalezenyOtvor> nalezenyOtvors = new List<NalezenyOtvor>();
        /// <summary>
        /// Filled by btnSelect_Click, in checked-row order, just before onSelect is raised.
        /// </summary>
        public List<NalezenyOtvor> vybranyotvor = new List<NalezenyOtvor>();
        /// <summary>
        /// Points marking openings already chosen; init ticks a row when its opening's p1 or p4 is
        /// almost equal to one of them. May be null.
        /// </summary>
        public List<XYZ> popsanyOtvory = new List<XYZ>();
        /// <summary>
        /// Notes that btnZoom_Click deletes and then refills with the recreated notes.
        /// </summary>
        public List<TextNote> otvoryTextNote = new List<TextNote>();


        /// <summary>
        /// Both events are raised with null args, each just before the form closes.
        /// </summary>
        public event EventHandler onSelect;
        public event EventHandler onClose;

        public void GiveFocusToRevit()
        {
            SetForegroundWindow(System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle);
        }

        [DllImport("user32.dll")]
        public static extern bool SetForegroundWindow(System.IntPtr hWnd);

        public SelectOpenings()
        {
            InitializeComponent();
            // Without a control box the title bar has no close button, leaving the form's buttons,
            // which raise onSelect or onClose first.
            this.ControlBox = false;
            this.Text = Application.LocalizationManager.GetString("PlochaMistnosti SelectOpenings", Application.currentCulture);
            this.btnSelect.Text = Application.LocalizationManager.GetString("PlochaMistnosti Vytvorit", Application.currentCulture);
            this.btnZoom.Text = Application.LocalizationManager.GetString("PlochaMistnosti Zoom", Application.currentCulture);
            this.btnClose.Text = Application.LocalizationManager.GetString("PlochaMistnosti Close", Application.currentCulture);
            this.HelpButtonClicked += new System.ComponentModel.CancelEventHandler(SelectOpenings_HelpButtonClicked);
        }

        private void SelectOpenings_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            System.Diagnostics.Process.Start(Application.HelpURL + "#AreaRoom");
        }

        /// <summary>
        /// Adds one row per opening, numbered from 1. Lengths are in feet, and 304.8 / 1000 turns
        /// them into metres: p1 and p4 10 ft apart give 3.05 m. Width is p1 to p4 and height is p1
        /// to p3, so a row reads like "2 - 4.50m2 (3.05m x1.48m)".
        /// </summary>
        public void init()
        {
            int i = 1;
            bool zaskrtnout;

            foreach (NalezenyOtvor item in nalezenyOtvors)
            {
                zaskrtnout = false;
                if (popsanyOtvory != null)
                {
                    foreach (XYZ bod in popsanyOtvory)
                    {
                        if (item.p1.IsAlmostEqualTo(bod) || item.p4.IsAlmostEqualTo(bod))
                        {
                            zaskrtnout = true;
                        }
                    }
                }

                var vzdalenost = item.p1.DistanceTo(item.p4) * (304.8 / 1000);
                var vyska = item.p1.DistanceTo(item.p3) * (304.8 / 1000);

                cbList.Items.Add(i + " - " + item.plocha.ToString("0.00") + "m2 (" + vzdalenost.ToString("0.00") + "m x" + vyska.ToString("0.00") + "m)", zaskrtnout);
                i++;
            }
        }

        private void btnSelect_Click(object sender, EventArgs e)
        {
            string str;
            int otvor;
            foreach (string item in cbList.CheckedItems)
            {
                // The text before the first '-' is the row number with a trailing space, which
                // int.Parse accepts: "3 - ..." gives index 2.
                str = item.Split('-')[0];
                otvor = int.Parse(str) - 1;

                vybranyotvor.Add(this.nalezenyOtvors[otvor]);
            }

            if (onSelect != null) onSelect(this, null);
            this.Close();
        }

        private void btnClose_Click(object sender, EventArgs e)
        {
            if (onClose != null) onClose(this, null);
            this.Close();
        }

        /// <summary>
        /// Runs before the check state changes and acts only on ticking. It reads the room id
        /// stored on the opening's element. When that id is invalid, nothing happens. When it
        /// differs from roomID and names an existing room, a dialog names that room. The row stays
        /// ticked either way.
        /// </summary>
        private void cbList_ItemCheck(object sender, System.Windows.Forms.ItemCheckEventArgs e)
        {
            if (e.NewValue == System.Windows.Forms.CheckState.Checked)
            {
                string str = cbList.Items[e.Index].ToString().Split('-')[0];
                int otvor = int.Parse(str) - 1;
                if (nalezenyOtvors[otvor].otvorElementID != null)
                {
                    Element otvorEl = document.GetElement(nalezenyOtvors[otvor].otvorElementID);
                    ElementId value = RWData.ReadModelCurve(otvorEl);
                    if (value != null)
                    {
                        // IntegerValue -1 is the invalid element id, so no room is stored for this
                        // opening.
                        if (value.IntegerValue == -1) return;
                        if (value != this.roomID)
                        {
                            Autodesk.Revit.DB.Architecture.Room room = document.GetElement(value) as Autodesk.Revit.DB.Architecture.Room;

                            // A room deleted since then no longer holds the opening.
                            if (room != null)
                                TaskDialog.Show(Application.LocalizationManager.GetString("PlochaMistnosti Otvor", Application.currentCulture), Application.LocalizationManager.GetString("PlochaMistnosti Otvor", Application.currentCulture) + " " + str + Application.LocalizationManager.GetString("PlochaMistnosti PatriDoMistnosti", Application.currentCulture) + " " + room.Name);
                        }
                    }
                }
            }
        }



        /// <summary>
        /// Renumbers the opening labels. Each note in otvoryTextNote is deleted, and a new note
        /// with the 10 mm type is placed at its point in the active view, numbered 1, 2, ... in
        /// list order. Both text note types are first found by name, or made by duplicating the
        /// first type found.
        /// </summary>
        private void btnZoom_Click(object sender, EventArgs e)
        {
            GiveFocusToRevit();
            ElementClassFilter filterTextNoteType = new ElementClassFilter(typeof(TextNoteType));
            FilteredElementCollector collectorTextNoteType = new FilteredElementCollector(document);

            List<TextNoteType> textnotetype5 = collectorTextNoteType.WherePasses(filterTextNoteType).OfType<TextNoteType>().ToList().Where(p => p.Name == "CS_Arial_5mm").ToList();
            TextNoteType textNote5 = null;
            // Exactly one type must have this name; otherwise the first text note type in the
            // document is duplicated under it.
            if (textnotetype5.Count == 1)
            {
                textNote5 = textnotetype5[0];
            }
            else
            {
                var tnt = collectorTextNoteType.WherePasses(filterTextNoteType).OfType<TextNoteType>().First();
                if (tnt != null)
                {
                    textNote5 = (tnt.Duplicate("CS_Arial_5mm") as TextNoteType);
                    // Text size is in feet: 5 mm / 304.8 mm per foot = 0.0164 ft. The 10 mm type
                    // below uses twice that.
                    textNote5.get_Parameter(BuiltInParameter.TEXT_SIZE).Set(0.016404199475065617);
                    textNote5.get_Parameter(BuiltInParameter.LINE_COLOR).Set(0);
                    textNote5.get_Parameter(BuiltInParameter.TEXT_BACKGROUND).Set(0);
                    textNote5.get_Parameter(BuiltInParameter.TEXT_BOX_VISIBLE).Set(0);    //0-vypnuty,1-zapnuty
                }
            }

            List<TextNoteType> textnotetype10 = collectorTextNoteType.WherePasses(filterTextNoteType).OfType<TextNoteType>().ToList().Where(p => p.Name == "CS_Arial_10mm").ToList();
            TextNoteType textNote10 = null;
            if (textnotetype10.Count == 1)
            {
                textNote10 = textnotetype10[0];
            }
            else
            {
                var tnt = collectorTextNoteType.WherePasses(filterTextNoteType).OfType<TextNoteType>().First();
                if (tnt != null)
                {
                    textNote10 = (tnt.Duplicate("CS_Arial_10mm") as TextNoteType);
                    textNote10.get_Parameter(BuiltInParameter.TEXT_SIZE).Set(0.03280839895013123);
                    textNote10.get_Parameter(BuiltInParameter.LINE_COLOR).Set(0);
                    textNote10.get_Parameter(BuiltInParameter.TEXT_BACKGROUND).Set(0);
                    textNote10.get_Parameter(BuiltInParameter.TEXT_BOX_VISIBLE).Set(0);    //0-vypnuty,1-zapnuty
                }
            }

            // Points are copied out because the notes are deleted in the same loop.
            List<XYZ> kopiepopsanyOtvory = new List<XYZ>();

            foreach (TextNote item in otvoryTextNote)
            {
                kopiepopsanyOtvory.Add(item.Coord);
                document.Delete(item.Id);
            }
            document.Regenerate();//pokud bychom nezapsali, tak by stále byly v paměti
            otvoryTextNote.Clear();

            int cislo = 1;
            TextNote textNote = null;
            foreach (XYZ item in kopiepopsanyOtvory)
            {
                textNote = document.Create.NewTextNote(document.ActiveView, item, document.ActiveView.RightDirection, document.ActiveView.UpDirection, 10.5, TextAlignFlags.TEF_ALIGN_LEFT, cislo + "");
                textNote.TextNoteType = textNote10;
                otvoryTextNote.Add(textNote);
                cislo++;
            }
        }
    }
}
