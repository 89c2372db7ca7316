namespace Dvere
{
    using Autodesk.Revit.Attributes;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.UI;

    /// <summary>
    /// Enable Door Updater
    /// </summary>
    [Transaction(TransactionMode.Automatic)]
    internal class EnableUpdater : IExternalCommand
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
                // Without the shared updater instance there is no id to register or to attach
                // triggers to.
                message = "Door updater not exists";
                return Result.Failed;
            }

            // RELATED DOORS FILTER
            // FAMILY INSTANCES
            ElementClassFilter familyInstanceFilter = new ElementClassFilter(typeof(FamilyInstance));

            // DOOR FILTER
            ElementCategoryFilter doorFilter = new ElementCategoryFilter(BuiltInCategory.OST_Doors);

            // COMBINED FILTER
            LogicalAndFilter doorInstanceFilter = new LogicalAndFilter(familyInstanceFilter, doorFilter);

            // The updater is registered only when absent, so repeated runs do not register the
            // same id twice. The true argument marks it optional for documents opened without this
            // add-in.
            if (!UpdaterRegistry.IsUpdaterRegistered(WelneVia.Application.updater.GetUpdaterId()))
                UpdaterRegistry.RegisterUpdater(WelneVia.Application.updater, true);

            // Triggers belong to this document only, so enabling here does not label doors in
            // other open documents.
            UpdaterRegistry.AddTrigger(WelneVia.Application.updater.GetUpdaterId(),
                document, doorInstanceFilter, Element.GetChangeTypeAny());

            // Additions get their own trigger, and the updater reads both added and modified ids.
            UpdaterRegistry.AddTrigger(WelneVia.Application.updater.GetUpdaterId(),
                document, doorInstanceFilter, Element.GetChangeTypeElementAddition());

            return Result.Succeeded;
        }
    }
}
