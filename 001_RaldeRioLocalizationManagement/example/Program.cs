using System;
using System.Globalization;
using System.Windows.Forms;

namespace RaldeRio.LocalizationManagement.Example
{
    /// <summary>
    /// Example: creates the "Example" localization in the folder given on the command line, looks
    /// up a few strings (missing ones are stored as "#key") and opens the full editor.
    /// </summary>
    static class Program
    {
        [STAThread]
        static void Main(string[] args)
        {
            string folder = args.Length > 0 ? args[0] : Environment.CurrentDirectory;
            LocalizationManager manager = new LocalizationManager("Example", folder, new CultureInfo("cs-CZ"), AssemblyCallType.EntryAssembly, LocalizationLearningMode.DefaultValue);

            Console.WriteLine(manager.GetString("Greeting", false, Environment.UserName));
            Console.WriteLine(manager.GetUnformatedString("Title"));
            Console.WriteLine("{0}: {1}", manager.LocalizationFileName, manager.StringResources.Count);

            Application.EnableVisualStyles();
            Console.WriteLine(manager.LaunchLocalizationEditor() ? "Saved." : "Cancelled.");
        }
    }
}
