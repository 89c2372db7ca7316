/*
 * Revit external command that passes the active application, document and view to a duct-type
 * dialog and shows it modally over Revit's main window. It returns Succeeded whatever the dialog
 * outcome.
 */
using System;

using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;


namespace Optimal
{
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]
    class CommandCreateIzolace : IExternalCommand
    {
        public UIApplication uiApp;
        public UIDocument uidoc;
        public Document document;
        public View view;

        private static WindowHandle _hWndRevit = null;


        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            uiApp = commandData.Application;
            uidoc = uiApp.ActiveUIDocument;
            document = uidoc.Document;
            view = document.ActiveView;

            using (DuctTypesForm form = new DuctTypesForm())
            {
                form.uiApp = uiApp;
                form.uidoc = uidoc;
                form.document = document;
                form.view = view;

                form.initForm();
                // Giving the dialog an owner keeps it on top of Revit's window instead of opening
                // it as an unowned top-level window.
                form.ShowDialog(new RevitWindow());
            }

           return Result.Succeeded;
        }

        /// <summary>
        /// Owner wrapper that reads the current process's main window handle each time Handle is
        /// accessed.
        /// </summary>
        private class RevitWindow : System.Windows.Forms.IWin32Window
        {
            public IntPtr Handle
            {
                get { return System.Diagnostics.Process.GetCurrentProcess().MainWindowHandle; }
            }

        }
    }
}
