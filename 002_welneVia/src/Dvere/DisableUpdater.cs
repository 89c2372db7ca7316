namespace Dvere
{
    using Autodesk.Revit.Attributes;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.UI;

    /// <summary>
    /// Disable Door Updater
    /// </summary>
    [Transaction(TransactionMode.Automatic)]
    internal class DisableUpdater : IExternalCommand
    {
        //------------------------------   VARIABLES   ------------------------------

        /// <summary>
        /// Application
        /// </summary>
        public Autodesk.Revit.UI.UIApplication uiApp;

        /// <summary>
        /// UI Document
        /// </summary>
        public Autodesk.Revit.UI.UIDocument uiDoc;

        /// <summary>
        /// Document
        /// </summary>
        public Autodesk.Revit.DB.Document document;

        /// <summary>
        /// We will use this view
        /// </summary>
        public View view;

        //------------------------------   METHODS   ------------------------------

        /// <summary>
        /// Execute - entry point for external command
        /// </summary>
        /// <param name="commandData">command data</param>
        /// <param name="message">return fail message</param>
        /// <param name="elements">element set</param>
        /// <returns>result</returns>
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            this.uiApp = commandData.Application;
            this.uiDoc = uiApp.ActiveUIDocument;
            this.document = uiDoc.Document;
            this.view = document.ActiveView;

            // DOOR UPDATER
            if (WelneVia.Application.updater == null)
            {
                // With no shared updater instance there is no id to unregister, so the command
                // fails with this message.
                message = "Door updater not exists";
                return Result.Failed;
            }

            // Checking first means running the command while the updater is already off still
            // succeeds.
            if (UpdaterRegistry.IsUpdaterRegistered(WelneVia.Application.updater.GetUpdaterId()))
            {
                UpdaterRegistry.UnregisterUpdater(WelneVia.Application.updater.GetUpdaterId());
            }

            // This result is the same whether the updater was unregistered here or was already
            // off.
            return Result.Succeeded;
        }
    }
}
