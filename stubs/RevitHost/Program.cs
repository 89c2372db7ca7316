// Example host: does the CAD host's part for one add-in class and no more (the host itself is not rebuilt).
//   RevitHost <add-in dll> <class> [model file] [answers file]
// IExternalApplication: OnStartup on a stand-in UIControlledApplication, then the ribbon it built is printed.
// IExternalCommand: opens the model (RevitStub.ModelFile), runs Execute as the host does, prints Result and
// message, saves the model back. Answers (picks, dialogs, forms) are read from the answers file (RevitStub.Answers).
using System;
using System.IO;
using System.Reflection;
using Autodesk.Revit.UI;
using RevitStub;

static class Program
{
    [STAThread]
    static int Main(string[] args)
    {
        if (args.Length < 2) { Console.WriteLine("RevitHost <add-in dll> <class> [model file] [answers file]"); return 2; }
        Host.WindowsSettings();
        // loaded from its own folder, so the files shipped beside the DLL (settings, icons) are found
        var asm = Assembly.LoadFrom(Path.GetFullPath(args[0]));
        var type = asm.GetType(args[1], true);
        if (args.Length > 3) Answers.LoadFile(args[3]);
        var obj = Activator.CreateInstance(type);
        int rc = 0;
        if (obj is IExternalApplication app)
        {
            var ui = Host.Start(app, out var result, out var error);
            if (error != null) { Console.WriteLine("OnStartup stopped: " + error.GetType().FullName + ": " + error.Message); rc = 1; }
            else Console.WriteLine("OnStartup: " + result);
            Console.WriteLine("Ribbon:");
            Console.Write(Host.Ribbon(ui));
        }
        else if (obj is IExternalCommand cmd)
        {
            if (AddInStart.BehindLicenceCheck(asm, Host.App)) Console.WriteLine("Add-in started behind its licence check (settings, document handlers)");
            var doc = args.Length > 2 ? Host.Open(Path.GetFullPath(args[2])) : Host.NewDocument();
            try
            {
                var result = Host.RunCommand(cmd, doc, out var message);
                Console.WriteLine("Result: " + result + (string.IsNullOrEmpty(message) ? "" : " message: " + message));
                rc = result == Result.Failed ? 1 : 0;
            }
            catch (Exception e) { Console.WriteLine("Command threw: " + e); rc = 1; }
            if (args.Length > 2) { doc.Save(); Console.WriteLine("Model saved: " + doc.PathName); }
        }
        else { Console.WriteLine(args[1] + " is neither an IExternalCommand nor an IExternalApplication"); rc = 2; }
        Environment.Exit(rc);
        return rc;
    }
}
