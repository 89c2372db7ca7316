using System.Collections.Generic;
using System.Windows.Forms;

namespace RaldeRio.LocalizationManagement
{
    /// <summary>
    /// Offers the languages defined beside the manager's file, the current one preselected.
    /// </summary>
    public partial class SelectLanguageForm : Form
    {
        /// <summary>
        /// Culture name of the chosen language, or null when none is chosen.
        /// </summary>
        public string SelectedCountryCode
        {
            get
            {
                LocalizationManager selected = cb_Languages.SelectedItem as LocalizationManager;
                return selected == null ? null : selected.CultureCode;
            }
        }

        public SelectLanguageForm(LocalizationManager manager)
        {
            InitializeComponent();

            foreach (KeyValuePair<string, LocalizationManager> item in manager.GetDefinedLanguages())
            {
                cb_Languages.Items.Add(item.Value);
                if (item.Key == manager.CultureCode)
                {
                    cb_Languages.SelectedItem = item.Value;
                }
            }
        }
    }
}
