/*
 * Revit external command that takes the active application, document and view, passes them to an
 * annotation dialog, shows that dialog modally, then returns success.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using System.Windows.Forms;


namespace Optimal
{
    /// <summary>
    /// With manual transaction mode Revit opens no transaction for the command, so any model change
    /// made from the form must open its own.
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]

    class CommandAnnotate : IExternalCommand
    {
        public UIApplication uiApp;
        public UIDocument uidoc;
        public Document document;
        public Autodesk.Revit.DB.View view;

        private static WindowHandle _hWndRevit = null;

        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
          
            uiApp = commandData.Application;
            uidoc = uiApp.ActiveUIDocument;
            document = uidoc.Document;
            view = document.ActiveView;

            // All four fields are set before initForm is called, and the using block disposes the
            // form once ShowDialog returns.
            using (AnnotationForm form = new AnnotationForm())
            {
                form.uiApp = uiApp;
                form.uidoc = uidoc;
                form.document = document;
                form.view = view;

                form.initForm();
                form.ShowDialog();
            }

            return Result.Succeeded;
        }

       
    }
}
