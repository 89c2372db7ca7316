/*
 * Drives the modal language editor end to end through its WinForms controls. Each test writes
 * language files into the per-test folder from FolderTest and launches the editor through
 * LocalizationManager.LaunchLocalizationEditor. It acts on the open form from a timer armed
 * beforehand, because the launch call does not return until the form closes. Controls are reached
 * through their private field names, so renaming a field in the form breaks these tests. After the
 * form closes, the files are reloaded to check what OK saved and what Storno left alone.
 */
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RaldeRio.LocalizationManagement;
using Xunit;

namespace LocalizationManagement.Tests
{
    public class LanguageDefinitionsFormTests : FolderTest
    {
        /// <summary>
        /// Makes a DefaultValue manager whose file already holds one key whose value is the key
        /// plus the culture, so Create("cs-CZ", "Hello") stores Hello = "Hello cs-CZ"; the import
        /// test shows that value being replaced.
        /// </summary>
        private LocalizationManager Create(string culture, string key) 
        {
            var manager = Create(culture, LocalizationLearningMode.DefaultValue);
            manager.SetString(key, key + " " + culture);
            return manager;
        }

        /// <summary>
        /// Opens the full editor the way a caller does, runs the steps in it and presses OK or Storno.
        /// </summary>
        private static bool Edit(LocalizationManager manager, bool ok, Action<LanguageDefinitionsForm> steps)
        {
            // The timer has to be armed before LaunchLocalizationEditor, which shows the editor
            // modally; its ticks run inside that dialog's message loop, so the steps execute while
            // the form is open.
            When<LanguageDefinitionsForm>(f =>
            {
                steps(f);
                // Clicking btn_OK or btn_Storno ends the modal loop and decides the launch result:
                // OK returns true and writes the files, Storno returns false.
                Field<Button>(f, ok ? "btn_OK" : "btn_Storno").PerformClick();
            });
            return manager.LaunchLocalizationEditor();
        }

        [Fact]
        public void AddsALanguageInTheLocalizationsFolder()
        {
            var manager = Create("cs-CZ", "Hello");
            Assert.True(Edit(manager, true, f =>
            {
                // ChooseNewLanguageForm opens modally from the menu click below, so its answer is
                // armed first; setting DialogResult closes it with the selection in place.
                When<ChooseNewLanguageForm>(c =>
                {
                    var list = Field<ListBox>(c, "lb_Cultures");
                    // A culture that already has a file, cs-CZ here, is not offered again.
                    Assert.DoesNotContain(list.Items.Cast<CultureInfo>(), p => p.Name == "cs-CZ");
                    list.SelectedItem = list.Items.Cast<CultureInfo>().First(p => p.Name == "de-DE");
                    c.DialogResult = DialogResult.OK;
                });
                Field<ToolStripMenuItem>(f, "MenuItemAddLanguageMutation").PerformClick();
                // The new language is in the form's DefinedLanguages before OK; its file on disk
                // is checked only after the editor closes.
                Assert.Contains("de-DE", f.DefinedLanguages.Keys);
            }));
            Assert.True(File.Exists(FileOf("Main", "de-DE")));
            Assert.Equal(new[] { "cs-CZ", "de-DE" }, manager.GetDefinedLanguages().Keys.OrderBy(k => k));
        }

        [Fact]
        public void RemovedLanguagesAreNotWrittenBackByOK()
        {
            var manager = Create("cs-CZ", "Hello");
            Create("en-US", "Hello");
            Create("de-DE", "Hello");
            Assert.True(Edit(manager, true, f =>
            {
                var grid = Field<DataGridView>(f, "dg_Languages");
                grid.ClearSelection();
                // Selects every row but cs-CZ, so a single removal takes en-US and de-DE together;
                // column 0 holds the culture code.
                foreach (var row in grid.Rows.Cast<DataGridViewRow>().Where(r => (string)r.Cells[0].Value != "cs-CZ")) row.Selected = true;
                // The removal asks for confirmation in the library's message box, answered Yes.
                WhenMessageBox(m => m.DialogResult = DialogResult.Yes);
                Field<ToolStripMenuItem>(f, "MenuItemRemoveSelectedLanguage").PerformClick();
                Assert.Equal(new[] { "cs-CZ" }, grid.Rows.Cast<DataGridViewRow>().Select(r => r.Cells[0].Value));
            }));
            // After OK neither removed file exists, so saving did not recreate them, and the
            // manager lists only its own language.
            Assert.False(File.Exists(FileOf("Main", "en-US")) || File.Exists(FileOf("Main", "de-DE")));
            Assert.Equal(new[] { "cs-CZ" }, manager.GetDefinedLanguages().Keys);
        }

        [Theory]
        [InlineData(true)]
        [InlineData(false)]
        public void SynchronizedKeysAreSavedByOKAndDroppedByStorno(bool ok)
        {
            var manager = Create("cs-CZ", "Hello");
            Create("en-US", "Bye");
            // Synchronize gives each language the keys it lacks; Edit's result equals ok because
            // OK returns true and Storno false.
            Assert.Equal(ok, Edit(manager, ok, f => Field<ToolStripMenuItem>(f, "MenuItemSynchronize").PerformClick()));

            var english = Reload(FileOf("Main", "en-US"));
            var czech = Reload(FileOf("Main", "cs-CZ"));
            if (ok)
            {
                // Each file gains the other's key with "@" plus the key as its value, and the
                // Czech manager then counts 1 missing translation.
                Assert.Equal("@Hello", english.GetUnformatedString("Hello"));
                Assert.Equal("@Bye", czech.GetUnformatedString("Bye"));
                Assert.Equal(1, manager.MissingTranslations);
            }
            else
            {
                // Storno leaves each file with only its own key.
                Assert.Equal(new[] { "Bye" }, english.StringResources.Keys);
                Assert.Equal(new[] { "Hello" }, czech.StringResources.Keys);
            }
        }

        [Fact]
        public void ImportedResxAndAnEditedCellAreSavedByOK()
        {
            var manager = Create("cs-CZ", "Hello");
            string resx = Path.Combine(Folder, "Strings.resx");
            using (var writer = new System.Resources.ResXResourceWriter(resx))
            {
                writer.AddResource("Hello", "Ahoj");
                writer.AddResource("Bye", "Nashle");
            }
            Assert.True(Edit(manager, true, f =>
            {
                // The import opens a file dialog, matched by its type name ending in DialogForm;
                // its controls are found by kind and text because they are not reached by field
                // name.
                When(d => d.GetType().Name.EndsWith("DialogForm"), d =>
                {
                    var all = new System.Collections.Generic.List<Control> { d };
                    // Breadth-first walk: all grows while i runs over it, so every nested control
                    // is visited once.
                    for (int i = 0; i < all.Count; i++) all.AddRange(all[i].Controls.Cast<Control>());
                    // The editable combo box takes the file path, and the Open button loads it.
                    all.OfType<ComboBox>().First(c => c.DropDownStyle == ComboBoxStyle.DropDown).Text = resx;
                    all.OfType<Button>().First(b => b.Text.Contains("Open")).PerformClick();
                });
                Field<ToolStripMenuItem>(f, "mi_ImportRESX").PerformClick();
                var grid = Field<DataGridView>(f, "dg_Translations");
                var bye = grid.Rows.Cast<DataGridViewRow>().First(r => (string)r.Cells[0].Value == "Bye");
                bye.Cells[1].Value = "Sbohem";
                // Setting Cell.Value in code does not raise CellEndEdit, so the form's private
                // handler is called directly with the edited column and row to store the change.
                f.GetType().GetMethod("dg_Translations_CellEndEdit", System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance)
                    .Invoke(f, new object[] { grid, new DataGridViewCellEventArgs(1, bye.Index) });
            }));
            var czech = Reload(FileOf("Main", "cs-CZ"));
            // The import replaced the earlier "Hello cs-CZ" with Ahoj, and the edited cell
            // replaced Nashle with Sbohem.
            Assert.Equal("Ahoj", czech.GetString("Hello"));
            Assert.Equal("Sbohem", czech.GetString("Bye"));
        }
    }
}
