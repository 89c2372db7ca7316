using System;
using System.Windows.Forms;

namespace DuctSplitter
{
    /// <summary>
    /// Asks for the first number, prefix, suffix and zero padding of the marks; the onSelect
    /// handler reads the controls while the dialog is still open.
    /// </summary>
    public partial class PopisForm : Form
    {
        public event EventHandler onSelect;

        public PopisForm()
        {
            InitializeComponent();
        }

        private void btnSelect_Click(object sender, EventArgs e)
        {
            int i;
            if (!int.TryParse(txtIndex.Text, out i))
            {
                lblError.Visible = true;
                return;
            }
            if (onSelect != null) onSelect(this, EventArgs.Empty);
            this.Close();
        }
    }
}
