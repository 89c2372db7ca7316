/*
 * Exercises LocalizationManager against language files on disk. A manager is built per name,
 * folder and culture, strings are set or looked up, and a second manager reloaded from the same
 * file shows what was saved. The learning mode decides what a missing key does: ProductionRelease
 * answers with a placeholder and stores nothing, DefaultValue stores the placeholder, and OnDemand
 * opens an editor for the value. Dialogs the manager opens are answered by timers armed before the
 * call that shows them, and broken files are checked to be refused and left unchanged.
 */
using System.Globalization;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using RaldeRio.LocalizationManagement;
using Xunit;

namespace LocalizationManagement.Tests
{
    public class LocalizationManagerTests : FolderTest
    {
        [Fact]
        public void CreatesTheFileAndReloadsIt()
        {
            // The constructor writes the file even before any string is set.
            var manager = Create("cs-CZ", LocalizationLearningMode.DefaultValue);
            Assert.True(File.Exists(FileOf("Main", "cs-CZ")));
            // SetString saves at once: the reload below sees the value without any explicit Save
            // call.
            manager.SetString("Hello", "Ahoj {0}");

            var reloaded = Create("cs-CZ", LocalizationLearningMode.ProductionRelease);
            Assert.Equal(LocalizationLearningMode.ProductionRelease, reloaded.LearningMode);
            // GetString fills {0} from the arguments after the suppress flag, so "Ahoj {0}" with
            // "Petr" gives "Ahoj Petr"; GetUnformatedString returns the stored text unchanged.
            Assert.Equal("Ahoj Petr", reloaded.GetString("Hello", false, "Petr"));
            Assert.Equal("Ahoj {0}", reloaded.GetUnformatedString("Hello"));
        }

        [Fact]
        public void CreatesItsFileBesideTheCallingAssembly_RefusesOther()
        {
            // Without a folder argument the file goes to a Localizations folder beside the test
            // assembly, named name.culture.elf, outside the per-test folder.
            string file = Path.Combine(Path.GetDirectoryName(typeof(LocalizationManagerTests).Assembly.Location), "Localizations", "Beside.cs-CZ.elf");
            // The file lies outside the folder Dispose removes, so it is deleted here whatever the
            // asserts do.
            try
            {
                new LocalizationManager("Beside", new CultureInfo("cs-CZ"), AssemblyCallType.CallingAssembly, LocalizationLearningMode.DefaultValue).SetString("Hello", "Ahoj");
                Assert.True(File.Exists(file));
                Assert.Equal("Ahoj", Reload(file).GetString("Hello"));
            }
            finally { File.Delete(file); }
            // AssemblyCallType.Other is refused with NotSupportedException at construction.
            Assert.Throws<System.NotSupportedException>(() => new LocalizationManager("Beside", new CultureInfo("cs-CZ"), AssemblyCallType.Other, LocalizationLearningMode.DefaultValue));
        }

        [Fact]
        public void ProductionReleaseAnswersAMissingKeyWithAPlaceholder()
        {
            Create("cs-CZ", LocalizationLearningMode.DefaultValue);
            var manager = Create("cs-CZ", LocalizationLearningMode.ProductionRelease);
            // A missing key gives the placeholder with parentheses from GetString and without them
            // from GetUnformatedString, and ProductionRelease adds nothing to StringResources.
            Assert.Equal("#(Title)", manager.GetString("Title"));
            Assert.Equal("#Title", manager.GetUnformatedString("Title"));
            Assert.Empty(manager.StringResources);
        }

        [Fact]
        public void DefaultValueStoresAMissingKeyUnlessSuppressed()
        {
            var manager = Create("cs-CZ", LocalizationLearningMode.DefaultValue);
            // In DefaultValue mode the lookup stores the key with "#" plus the key as its value
            // and returns that, so GetString gives "#Title" without parentheses.
            Assert.Equal("#Title", manager.GetString("Title"));
            Assert.Equal("#Other", manager.GetUnformatedString("Other"));
            // Passing true as the second argument suppresses storing, and the call then answers as
            // ProductionRelease does, "#(Quiet)".
            Assert.Equal("#(Quiet)", manager.GetString("Quiet", true));
            Assert.Equal("#Quiet", manager.GetUnformatedString("Quiet", true));

            var reloaded = Create("cs-CZ", LocalizationLearningMode.ProductionRelease);
            // Only Title and Other reached the file; Quiet did not.
            Assert.Equal(new[] { "Other", "Title" }, reloaded.StringResources.Keys.OrderBy(k => k));
        }

        [Fact]
        public void OnDemandAsksForAMissingKey()
        {
            var manager = Create("cs-CZ", LocalizationLearningMode.OnDemand);
            // The editor opens inside the GetString call below, so its answer is armed first; the
            // text entered becomes the stored value.
            When<StringEntryEditorForm>(f =>
            {
                Field<TextBox>(f, "txt_Value").Text = "Dobrý den {0}";
                f.DialogResult = DialogResult.OK;
            });
            Assert.Equal("Dobrý den Petr", manager.GetString("Hello", false, "Petr"));
            // A fresh ProductionRelease manager reads the entered value back, so it was saved to
            // the file.
            Assert.Equal("Dobrý den {0}", Create("cs-CZ", LocalizationLearningMode.ProductionRelease).GetUnformatedString("Hello"));

            // Storno with "do not show again": null now, and no editor for the next key.
            When<StringEntryEditorForm>(f =>
            {
                Field<CheckBox>(f, "chb_SupressEditorWindow").Checked = true;
                f.DialogResult = DialogResult.Cancel;
            });
            // Cancel yields null instead of a placeholder, and the checked box sets
            // SupressEditorWindow.
            Assert.Null(manager.GetUnformatedString("Missing"));
            Assert.True(manager.SupressEditorWindow);
            // No answer is armed this time: the call returns null without showing an editor, and
            // the key is not stored.
            Assert.Null(manager.GetString("Missing"));
            Assert.False(manager.StringResources.ContainsKey("Missing"));
        }

        [Fact]
        public void SwitchesToAnotherLanguageAndRefusesABadCode()
        {
            Create("en-US", LocalizationLearningMode.DefaultValue).SetString("Hello", "Hello");
            var manager = Create("cs-CZ", LocalizationLearningMode.DefaultValue);
            manager.SetString("Hello", "Ahoj");

            // Switching loads the en-US file into the same manager, so lookups now return its
            // values.
            Assert.True(manager.SwitchToLanguage("en-US"));
            Assert.Equal("en-US", manager.CultureCode);
            Assert.Equal("Hello", manager.GetString("Hello"));

            // An unparsable culture code returns false, and the manager keeps en-US and its
            // strings.
            Assert.False(manager.SwitchToLanguage("xx-invalid"));
            Assert.Equal("Hello", manager.GetString("Hello"));

            // Release: a language with no file is refused, and the manager keeps its language and strings.
            var release = Create("en-US", LocalizationLearningMode.ProductionRelease);
            // In ProductionRelease a language without a file brings up a message box; closing it
            // lets SwitchToLanguage return false with culture and strings unchanged.
            WhenMessageBox(f => f.Close());
            Assert.False(release.SwitchToLanguage("de-DE"));
            Assert.Equal("en-US", release.CultureCode);
            Assert.Equal("Hello", release.GetString("Hello"));

            // A broken file (a key twice) is refused too, and the language keeps its name.
            Create("fr-FR", LocalizationLearningMode.DefaultValue).SetString("A", "1");
            // Appends a second entry with key A, so the fr-FR file holds A twice.
            File.WriteAllText(FileOf("Main", "fr-FR"), File.ReadAllText(FileOf("Main", "fr-FR")).Replace("</Strings>", "<StringEntry Key=\"A\">2</StringEntry></Strings>"));
            WhenMessageBox(f => f.Close());
            Assert.False(release.SwitchToLanguage("fr-FR"));
            // CountryName still gives en-US's display name after the failed switch.
            Assert.Equal(new CultureInfo("en-US").DisplayName, release.CountryName);
        }

        [Fact]
        public void ABrokenFileIsNotOverwrittenInALearningMode()
        {
            Create("cs-CZ", LocalizationLearningMode.DefaultValue).SetString("Title", "#Title");
            // Puts A twice, then B, at the start of the strings so that the file fails to load.
            string broken = File.ReadAllText(FileOf("Main", "cs-CZ")).Replace("<Strings>",
                "<Strings><StringEntry Key=\"A\">1</StringEntry><StringEntry Key=\"A\">2</StringEntry><StringEntry Key=\"B\">3</StringEntry>");
            File.WriteAllText(FileOf("Main", "cs-CZ"), broken);

            WhenMessageBox(f => f.Close());
            // Loading the broken file shows a message box, closed here; the manager is still
            // constructed.
            var manager = Create("cs-CZ", LocalizationLearningMode.DefaultValue);
            // Save refuses and returns false, and the SetString after it writes nothing either, so
            // the file text stays exactly the broken one.
            Assert.False(manager.Save());
            manager.SetString("C", "4");
            Assert.Equal(broken, File.ReadAllText(FileOf("Main", "cs-CZ")));
        }

        [Fact]
        public void LanguageSelectorSwitchesToTheChosenLanguage()
        {
            Create("en-US", LocalizationLearningMode.DefaultValue).SetString("Hello", "Hello");
            var manager = Create("cs-CZ", LocalizationLearningMode.DefaultValue);
            When<SelectLanguageForm>(f =>
            {
                var combo = Field<ComboBox>(f, "cb_Languages");
                Assert.Equal("cs-CZ", f.SelectedCountryCode);
                // The selector's items are LocalizationManager instances, one per defined
                // language, with the current culture preselected.
                combo.SelectedItem = combo.Items.Cast<LocalizationManager>().First(p => p.CultureCode == "en-US");
                f.DialogResult = DialogResult.OK;
            });
            Assert.True(manager.LaunchLanguageSelector());
            Assert.Equal("en-US", manager.CultureCode);
            Assert.Equal("Hello", manager.GetString("Hello"));
        }

        [Fact]
        public void ListsTheLanguagesOfItsOwnName()
        {
            Create("en-US", LocalizationLearningMode.DefaultValue);
            // MainOther.de-DE.elf lies in the same folder, and its name merely starts with Main,
            // so it must not be listed.
            Create("de-DE", LocalizationLearningMode.DefaultValue, "MainOther");
            var manager = Create("cs-CZ", LocalizationLearningMode.DefaultValue);

            var languages = manager.GetDefinedLanguages();
            Assert.Equal(new[] { "cs-CZ", "en-US" }, languages.Keys.OrderBy(k => k));
            // Each dictionary value is a manager for that language under the same localization
            // name.
            Assert.Equal("Main", languages["en-US"].LocalizationName);
        }
    }
}
