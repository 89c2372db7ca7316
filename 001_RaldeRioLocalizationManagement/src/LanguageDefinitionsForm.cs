/*
 * Backs a dialog for editing every language of a localization. The constructor reads the defined
 * languages into the left grid. Picking a language fills the key/value grid, and picking a key
 * fills the lower grid with that key's text in every other language. Edits in either grid are
 * written at once to the in-memory LocalizationManager objects held in DefinedLanguages. OK saves
 * all of them and Storno refreshes them, while the menu adds, removes, synchronizes or imports
 * languages. GetMissingTranslations keeps the status label's count current after each change.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Resources;
using System.Windows.Forms;

namespace RaldeRio.LocalizationManagement
{
    public partial class LanguageDefinitionsForm : Form
    {
        /// <summary>
        /// The manager the dialog was opened with; new languages copy its LocalizationName,
        /// CallingType and LearningMode, and are created in its LocalizationsFolder.
        /// </summary>
        public LocalizationManager Manager { get; private set; }

        /// <summary>
        /// Needs exactly one selected row. It takes the manager stored in the hidden third column
        /// and returns the DefinedLanguages entry with the same CultureCode, so that language must
        /// still be a key there or the indexer throws.
        /// </summary>
        public LocalizationManager SelectedManager
        {
            get
            {
                if (dg_Languages.SelectedRows.Count == 1)
                {
                    LocalizationManager dg_manager = dg_Languages.SelectedRows[0].Cells[2].Value as LocalizationManager;
                    return DefinedLanguages[dg_manager.CultureCode];
                }

                return null;
            }
        }

        /// <summary>
        /// Builds a new dictionary on each read, keyed by CountryName; two languages sharing a
        /// CountryName make Add throw ArgumentException.
        /// </summary>
        public Dictionary<string, LocalizationManager> DefinedLanguagesByCountryName
        {
            get
            {
                Dictionary<string, LocalizationManager> retval = new Dictionary<string, LocalizationManager>();
                foreach (KeyValuePair<string, LocalizationManager> item in DefinedLanguages)
                {
                    retval.Add(item.Value.CountryName, item.Value);
                }

                return retval;
            }
        }

        public Dictionary<string, LocalizationManager> DefinedLanguages { get; private set; }

        /// <summary>
        /// Unlike SelectedManager, this accepts several selected rows and returns the culture code
        /// of the first.
        /// </summary>
        public string SelectedLanguageCode
        {
            get
            {
                if (dg_Languages.SelectedRows.Count > 0)
                {
                    return dg_Languages.SelectedRows[0].Cells[0].Value.ToString();
                }
                return null;
            }
        }

        /// <summary>
        /// addkey becomes SelectKey, the key that LoadLanguageTranslations creates if missing and
        /// selects.
        /// </summary>
        public LanguageDefinitionsForm(LocalizationManager manager, string addkey = null)
        {
            InitializeComponent();

            Manager = manager;
            SelectKey = addkey;
            DefinedLanguages = LoadDefinedLanguages();
        }

        public string SelectKey { get; set; }

        /// <summary>
        /// Rebuilds the language grid from Manager.GetDefinedLanguages(), storing each manager
        /// object in the hidden column that SelectedManager reads back. Only the constructor
        /// assigns the result to DefinedLanguages; the menu handlers call this just to redraw the
        /// grid.
        /// </summary>
        public Dictionary<string, LocalizationManager> LoadDefinedLanguages()
        {
            Dictionary<string, LocalizationManager> newdict = Manager.GetDefinedLanguages();

            dg_Languages.Rows.Clear();
            foreach (KeyValuePair<string, LocalizationManager> item in newdict)
            {
                DataGridViewRow row = new DataGridViewRow();
                row.CreateCells(dg_Languages);
                row.Cells[0].Value = item.Value.CultureCode;
                row.Cells[1].Value = item.Value.CountryName;
                row.Cells[2].Value = item.Value;
                dg_Languages.Rows.Add(row);
            }
            this.dg_Languages.Update();

            // When called from the constructor DefinedLanguages is still null at this point, which
            // the null check in GetMissingTranslations allows for.
            GetMissingTranslations();

            return newdict;
        }

        public Dictionary<string, string> LoadLanguageTranslations(LocalizationManager manager)
        {
            Dictionary<string, string> newdict = new Dictionary<string, string>();

            dg_Translations.Rows.Clear();

            // A SelectKey absent from this language is inserted directly into StringResources with
            // an "@" placeholder, e.g. key "Title" gets the value "@Title".
            if (!string.IsNullOrWhiteSpace(SelectKey))
            {
                if (!manager.StringResources.ContainsKey(SelectKey))
                {
                    manager.StringResources.Add(SelectKey, String.Format("@{0}", SelectKey));
                }               
            }

            // Rows are added in key order, and only the row whose key equals SelectKey ends up
            // selected.
            var sortdatasource = manager.StringResources.OrderBy(p => p.Key);
            foreach (KeyValuePair<string, string> item in sortdatasource)
            {
                DataGridViewRow row = new DataGridViewRow();
                row.CreateCells(dg_Translations);
                row.Cells[0].Value = item.Key;
                row.Cells[1].Value = item.Value;
                dg_Translations.Rows.Add(row);

                if (!string.IsNullOrWhiteSpace(SelectKey))
                {
                    if (item.Key == SelectKey)
                    {
                        row.Selected = true;

                    }else
                    {
                        row.Selected = false;
                    }
                }
                
            }
            this.dg_Translations.Update();

            GetMissingTranslations();

            return newdict;
        }

        /// <summary>
        /// Lists the key's text in every language except omitLocalizationCode. The hidden third and
        /// fourth columns keep the culture code and key so dg_TranslationMutations_CellEndEdit can
        /// write an edit back to the right language.
        /// </summary>
        public Dictionary<string, string> LoadOtherTranslations(string key, string omitLocalizationCode)
        {
            Dictionary<string, string> newdict = new Dictionary<string, string>();

            dg_TranslationMutations.Rows.Clear();
            foreach (KeyValuePair<string, LocalizationManager> item in DefinedLanguages)
            {
                if (item.Key != omitLocalizationCode)
                {
                    DataGridViewRow row = new DataGridViewRow();
                    row.CreateCells(dg_TranslationMutations);
                    row.Cells[0].Value = item.Value.CountryName;
                    row.Cells[1].Value = item.Value.GetUnformatedString(key, true);
                    row.Cells[2].Value = item.Value.CultureCode;
                    row.Cells[3].Value = key;
                    dg_TranslationMutations.Rows.Add(row);
                }

            }

            this.dg_TranslationMutations.Update();

            GetMissingTranslations();
            return newdict;
        }

        public void AddKeyToAllLanguagesIfNotExist(string key, string omitculturecode)
        {
            foreach (KeyValuePair<string, LocalizationManager> item in DefinedLanguages)
            {
                if ((item.Key != omitculturecode) && (!item.Value.StringResources.ContainsKey(key)))
                {
                    item.Value.SetString(key, String.Format("@{0}", key), false);
                    GetMissingTranslations();
                }
            }
        }

        /// <summary>
        /// Sums each language's MissingTranslations into the status label; with no languages the
        /// label shows 0.
        /// </summary>
        public void GetMissingTranslations()
        {
            int misstranslations = 0;

            if ((this.DefinedLanguages != null) && (this.DefinedLanguages.Count > 0))
            {
                foreach (KeyValuePair<string, LocalizationManager> item in this.DefinedLanguages)
                {
                    misstranslations += item.Value.MissingTranslations;
                }
            }

            lbl_MissingTranslations.Text = String.Format("Chybějící překlady: {0}", misstranslations);

        }

        #region Events


        private void dg_Languages_SelectionChanged(object sender, EventArgs e)
        {
            if (SelectedManager != null)
            {
                // Swaps the key/value grid to the newly selected language; with zero or several
                // rows selected nothing is reloaded.
                LoadLanguageTranslations(SelectedManager);
                GetMissingTranslations();
            }
        }

        private void dg_Translations_SelectionChanged(object sender, EventArgs e)
        {
            if ((SelectedManager != null) && (dg_Translations.SelectedRows.Count == 1))
            {
                // The key comes from the first column of the single selected translation row, and
                // the current language is left out of the lower grid.
                LoadOtherTranslations(dg_Translations.SelectedRows[0].Cells[0].Value.ToString(), SelectedManager.CultureCode);
                GetMissingTranslations();
            }
        }

        private void dg_Translations_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                DataGridViewRow row = dg_Translations.Rows[e.RowIndex];
                if (SelectedManager != null)
                {
                    // Stores the edited row's key and value into the selected language. An emptied
                    // cell has a null Value, so ToString throws and the catch shows the message.
                    SelectedManager.SetString(row.Cells[0].Value.ToString(), row.Cells[1].Value.ToString(), false);
                    GetMissingTranslations();
                }
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }
        }

        private void dg_TranslationMutations_CellEndEdit(object sender, DataGridViewCellEventArgs e)
        {
            try
            {
                DataGridViewRow row = dg_TranslationMutations.Rows[e.RowIndex];
                // The hidden culture code picks the target language, and the hidden key names the
                // entry to overwrite.
                string id = row.Cells[2].Value.ToString();
                DefinedLanguages[id].SetString(row.Cells[3].Value.ToString(), row.Cells[1].Value.ToString(), false);
                GetMissingTranslations();
            }
            catch (Exception ex)
            {
                MessageBox.Show(ex.Message);
            }

        }

        private void OnButtonStornoClick(object sender, EventArgs e)
        {
            // Nothing is saved and DialogResult is not set; each language's Refresh runs before
            // the dialog closes.
            foreach (KeyValuePair<string, LocalizationManager> item in DefinedLanguages)
            {
                item.Value.Refresh();
            }
            Close();
        }

        private void OnButtonOKClick(object sender, EventArgs e)
        {
            // všechny lokalizace se musí uložit.
            foreach (KeyValuePair<string, LocalizationManager> item in DefinedLanguages)
            {
                // Every language is saved, including ones added in this session, before
                // DialogResult is set to OK.
                item.Value.Save();
            }
            DialogResult = System.Windows.Forms.DialogResult.OK;
            Close();
        }

        private void OnMenuItemAddLanguageMutation(object sender, EventArgs e)
        {
            ChooseNewLanguageForm newLanguageForm = new ChooseNewLanguageForm(DefinedLanguages);
            if (newLanguageForm.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                foreach (string item in newLanguageForm.SelectedCountryCodes)
                {
                    // The folder passed is the parent of Manager.LocalizationsFolder: for
                    // "C:\App\Lang\cs" the constructor gets "C:\App\Lang". Name, calling type and
                    // learning mode are copied from Manager. A code already in DefinedLanguages
                    // makes Add throw.
                    LocalizationManager newLanguageManager = new LocalizationManager(Manager.LocalizationName, Path.GetDirectoryName(Manager.LocalizationsFolder), new CultureInfo(item), Manager.CallingType, Manager.LearningMode);
                    DefinedLanguages.Add(item, newLanguageManager);
                }
                // The return value is dropped, so DefinedLanguages keeps the managers just added.
                LoadDefinedLanguages();
            }
        }

        private void OnMenuItemRemoveSelectedLanguageClick(object sender, EventArgs e)
        {
            // Deletion asks for a Yes/No confirmation first, and nothing happens when no row is
            // selected.
            if ((dg_Languages.SelectedRows.Count > 0) && (MessageBox.Show("Skutečně chcete smazat zvolené lokalizace? Tato akce je nevratná..", "Smazání lokalizací", MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes))
            {
                foreach (DataGridViewRow item in dg_Languages.SelectedRows)
                {
                    LocalizationManager delete = item.Cells[2].Value as LocalizationManager;
                    // Destroy runs on the manager stored in the row, and its CultureCode then
                    // removes the matching DefinedLanguages entry.
                    delete.Destroy();
                    // the row goes with its language: a row still selected when the grid reloads is looked up
                    dg_Languages.Rows.Remove(item);
                    DefinedLanguages.Remove(delete.CultureCode);
                }
                LoadDefinedLanguages();
            }
        }

        private void OnMenuItemSynchronizeClick(object sender, EventArgs e)
        {
            // projede všechny jazyky a všechny jejich stringy. pokud nejsou v nějakém jazyce přítomné, přidá je s prefixem "@"
            foreach (KeyValuePair<string, LocalizationManager> item in DefinedLanguages)
            {
                foreach (KeyValuePair<string, string> kvp in item.Value.StringResources)
                {
                    // Passing item.Key as the omitted code means the StringResources being
                    // enumerated is never added to inside this loop.
                    AddKeyToAllLanguagesIfNotExist(kvp.Key, item.Key);
                }
            }
        }



        private void OnMenuItemSwitchLanguage_Click(object sender, EventArgs e)
        {
            // Delegates to the dialog's own Manager, whatever language is selected in the grid.
            Manager.LaunchLanguageSelector();
        }

        private void OnMenuItemImportRESX_Click(object sender, EventArgs e)
        {
            if (ofd.ShowDialog()== System.Windows.Forms.DialogResult.OK)
            {
                try
                {
                    // Every entry of the chosen .resx goes into the selected language's
                    // StringResources without SetString. Existing keys are overwritten, new ones
                    // are added, and each value is stored as its ToString text.
                    ResXResourceReader reader = new ResXResourceReader(ofd.FileName);

                    foreach (DictionaryEntry de in reader)
                    {
                        // With no single language selected SelectedManager is null, and the
                        // exception that follows is shown by the catch.
                        if (SelectedManager.StringResources.ContainsKey(de.Key.ToString()))
                        {
                            SelectedManager.StringResources[de.Key.ToString()] = de.Value.ToString();

                        }else
                        {
                            SelectedManager.StringResources.Add(de.Key.ToString(), de.Value.ToString());
                        }
                    }
                    reader.Close();
                    
                    
                    // Re-running the selection handler redraws the key/value grid so the imported
                    // values show up.
                    dg_Languages_SelectionChanged(dg_Languages, EventArgs.Empty);

                }catch (Exception ex)
                {
                    MessageBox.Show(ex.Message);
                }
            }
        }

        #endregion
    }
}
