namespace Dvere
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Autodesk.Revit.Attributes;
    using Autodesk.Revit.DB;
    using Autodesk.Revit.UI;

    /// <summary>
    /// Command for adding orientation left and right before wall hosting doors
    /// </summary>
    [Regeneration(RegenerationOption.Manual)]
    [Transaction(TransactionMode.Automatic)]
    internal class Command : IExternalCommand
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

            // FOREACH ALL VIEWS, STORE ITEMS WHICH WAS ALREADY DESCRIBED - #2780649
            List<ElementId> doors = new List<ElementId>();

            // ALL VIEWS WHICH CAN BE USED FOR DOOR FAMILIES
            ElementClassFilter viewFilter = new ElementClassFilter(typeof(View));
            FilteredElementCollector vCol = new FilteredElementCollector(document);
            // Only floor plans are kept, and every door is passed once per floor plan, so a model
            // with three plans describes each door three times.
            List<View> views = vCol.WherePasses(viewFilter)
                .OfType<View>()
                .Where(p => p.ViewType == ViewType.FloorPlan)
                .ToList();

            // FOREACH ALL VIEWS
            foreach (View v in views)
            {
                // INSTANCES
                ICollection<ElementId> ids = null;
                try
                {
                    // FAMILY INSTANCES
                    ElementClassFilter familyInstanceFilter = new ElementClassFilter(typeof(FamilyInstance));

                    // DOOR FILTER
                    ElementCategoryFilter doorFilter = new ElementCategoryFilter(BuiltInCategory.OST_Doors);

                    // COMBINED FILTER
                    LogicalAndFilter doorInstanceFilter = new LogicalAndFilter(familyInstanceFilter, doorFilter);

                    // COLLECT ALL
                    FilteredElementCollector col = new FilteredElementCollector(document);
                    // The collector covers the whole document, not the view, so each floor plan
                    // gets the same door ids and only the view passed to execute changes.
                    ids = col.WherePasses(doorInstanceFilter).ToElementIds();
                }
                catch
                {
                    // A floor plan whose door collection throws is skipped and the loop goes on
                    // with the next view.
                    continue;
                }

                // IF DOORS EXIST
                if (ids != null)
                {
                    // CLASS FOR DESCRIBE DOOR
                    DescribeDoor describeDoor = new DescribeDoor();
                    // One DescribeDoor per floor plan, given the document before any execute call.
                    describeDoor.document = document;

                    foreach (ElementId id in ids)
                    {
                        if (!doors.Contains(id))
                        {
                            // The full command passes true while the automatic updater passes
                            // false for the same call.
                            describeDoor.execute(id, v, true);
                        }
                    }
                }
            }

            // Succeeded is returned even when no floor plan or no door was found.
            return Result.Succeeded;
        }
    }
}
