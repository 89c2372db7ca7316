using System;
using System.Windows.Forms;
using Autodesk.Revit.DB;

namespace DuctSplitter
{
    /// <summary>
    /// Asks for the coupling length (mm) of one duct or pipe whose coupling could not be measured;
    /// delka and d carry the piece length and the curve to the onSet handler.
    /// </summary>
    public partial class SpojkaForm : System.Windows.Forms.Form
    {
        public double delka;
        public MEPCurve d;

        public event EventHandler onSet;

        public SpojkaForm()
        {
            InitializeComponent();
        }

        private void btnSet_Click(object sender, EventArgs e)
        {
            double x;
            if (!double.TryParse(txtSpojka.Text, out x))
            {
                lblError.Visible = true;
                return;
            }
            if (onSet != null) onSet(this, EventArgs.Empty);
            this.Close();
        }
    }
}
