using System.Windows.Forms;

namespace RaldeRio.LocalizationManagement
{
    /// <summary>
    /// Asks for the value of one missing key. It saves nothing: the manager stores ResourceValue
    /// after OK.
    /// </summary>
    public partial class StringEntryEditorForm : Form
    {
        public string ResourceValue
        {
            get { return txt_Value.Text; }
        }

        /// <summary>
        /// Ticked when no more editor windows should be shown for this manager.
        /// </summary>
        public bool SupressEditorWindow
        {
            get { return chb_SupressEditorWindow.Checked; }
        }

        public StringEntryEditorForm(LocalizationManager manager, string cultureCode, string key, string value)
        {
            InitializeComponent();

            txt_CultureCode.Text = cultureCode;
            txt_Key.Text = key;
            txt_Value.Text = value;
        }
    }
}
