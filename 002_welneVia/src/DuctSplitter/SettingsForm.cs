using System;
using System.Windows.Forms;

namespace DuctSplitter
{
    /// <summary>
    /// Asks for the piece lengths (mm) of rectangular ducts, round ducts and pipes; Splitter reads
    /// the three boxes in its split handler, which runs while the dialog is still open.
    /// </summary>
    public partial class SettingsForm : Form
    {
        public event EventHandler split;

        public SettingsForm()
        {
            InitializeComponent();
        }

        private void btnSplit_Click(object sender, EventArgs e)
        {
            double d;
            if (!double.TryParse(txtRectDelka.Text, out d) || !double.TryParse(txtRoundDelka.Text, out d) || !double.TryParse(txtPipeDelka.Text, out d))
            {
                lblError.Visible = true;
                return;
            }
            if (split != null) split(this, EventArgs.Empty);
            this.Close();
        }
    }
}
