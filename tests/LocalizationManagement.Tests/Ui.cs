using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using RaldeRio.LocalizationManagement;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace LocalizationManagement.Tests
{
    /// <summary>
    /// A fresh folder per test, and answers for the library's modal dialogs.
    /// </summary>
    public abstract class FolderTest : IDisposable
    {
        /// <summary>What Windows gives every user: a Desktop folder (Mono's file dialog reopens the folder it last showed).</summary>
        static FolderTest() => Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify));

        protected readonly string Folder = Path.Combine(Path.GetTempPath(), "lmtest-" + Guid.NewGuid().ToString("N"));

        protected string FileOf(string name, string culture) => Path.Combine(Folder, "Localizations", name + "." + culture + ".elf");

        /// <summary>A manager of that name and culture in the test's folder (its file created or loaded).</summary>
        protected LocalizationManager Create(string culture, LocalizationLearningMode mode, string name = "Main") =>
            new LocalizationManager(name, Folder, new CultureInfo(culture), AssemblyCallType.CallingAssembly, mode);

        /// <summary>The file loaded again, in ProductionRelease mode.</summary>
        protected static LocalizationManager Reload(string file) => new LocalizationManager(file, LocalizationLearningMode.ProductionRelease);

        public void Dispose()
        {
            if (Directory.Exists(Folder)) Directory.Delete(Folder, true);
        }

        /// <summary>
        /// Once a visible open form matches, runs act on it (from a timer, so inside ShowDialog).
        /// </summary>
        protected static Timer When(Func<Form, bool> match, Action<Form> act)
        {
            var timer = new Timer { Interval = 100 };
            timer.Tick += (s, e) =>
            {
                Form form = Application.OpenForms.Cast<Form>().LastOrDefault(f => f.Visible && match(f));
                if (form == null) return;
                timer.Dispose();
                act(form);
            };
            timer.Start();
            return timer;
        }

        protected static Timer When<T>(Action<T> act) where T : Form => When(f => f is T, f => act((T)f));

        /// <summary>Once the library's message box shows, runs act on it.</summary>
        protected static Timer WhenMessageBox(Action<Form> act) => When(f => f.GetType().Name == "MessageBoxForm", act);

        protected static T Field<T>(object form, string name) =>
            (T)form.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
    }
}
