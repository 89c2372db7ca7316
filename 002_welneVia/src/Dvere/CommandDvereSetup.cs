namespace Dvere
{
    using Autodesk.Revit.Attributes;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.UI;

    /// <summary>
    /// Command for show Dvere Setup
    /// </summary>
    [Regeneration(RegenerationOption.Manual)]
    [Transaction(TransactionMode.Automatic)]
    internal class CommandDvereSetup : IExternalCommand
    {
        /// <summary>
        /// Execute - entry point for external command
        /// </summary>
        /// <param name="commandData">command data</param>
        /// <param name="message">return fail message</param>
        /// <param name="elements">element set</param>
        /// <returns>result</returns>
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            // The dialog is modal, so Revit waits until it closes, and the using block disposes
            // the form afterwards.
            using (DvereSetup form = new DvereSetup())
            {
                form.ShowDialog();
            }

            // Succeeded is returned whatever the user did in the dialog.
            return Result.Succeeded;
        }
    }
}
