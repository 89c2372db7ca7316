/*
 * Opens a fixed web catalog address through the shell when the command runs and always reports
 * success; no document is read or changed.
 */
namespace WelneVia.Online
{
    using Autodesk.Revit.Attributes;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.UI;
    using System.Diagnostics;

    [Regeneration(RegenerationOption.Manual), Transaction(TransactionMode.Manual)]
    public class Knihovna : IExternalCommand
    {
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            Process process = new Process();
            process.StartInfo.FileName = "http://www.familylibrary.example/catalog/?fo=RFA";
            process.Start();
            return Result.Succeeded;
        }
    }
}
