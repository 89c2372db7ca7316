using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;

namespace RaldeRio.LocalizationManagement
{
    /// <summary>
    /// Lists the cultures that have no language yet; several can be chosen at once.
    /// </summary>
    public partial class ChooseNewLanguageForm : Form
    {
        /// <summary>
        /// Culture names (CultureInfo.Name) of the chosen cultures.
        /// </summary>
        public List<string> SelectedCountryCodes
        {
            get { return lb_Cultures.SelectedItems.Cast<CultureInfo>().Select(p => p.Name).ToList(); }
        }

        public ChooseNewLanguageForm(Dictionary<string, LocalizationManager> definedLanguages)
        {
            InitializeComponent();

            foreach (CultureInfo culture in CultureInfo.GetCultures(CultureTypes.AllCultures).OrderBy(p => p.DisplayName))
            {
                if ((culture.Name != "") && (!definedLanguages.ContainsKey(culture.Name)))
                {
                    lb_Cultures.Items.Add(culture);
                }
            }
        }
    }
}
