using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;

namespace Optimal
{
    /// <summary>
    /// Draws flow-direction arrows at the open ends of the ducts and pipes of the systems checked
    /// in SmerProudeniForm, in each checked floor plan.
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]
    class CommandKoncePotrubi : IExternalCommand
    {
        public UIApplication uiApp;
        public UIDocument uidoc;
        public Document document;
        public Autodesk.Revit.DB.View view;

        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            uiApp = commandData.Application;
            uidoc = uiApp.ActiveUIDocument;
            document = uidoc.Document;
            view = document.ActiveView;

            using (SmerProudeniForm form = new SmerProudeniForm())
            {
                form.uiApp = uiApp;
                form.uidoc = uidoc;
                form.document = document;
                form.view = view;

                form.initForm();
                form.generate += new EventHandler(form_generate);
                form.ShowDialog();
            }

            return Result.Succeeded;
        }

        /// <summary>
        /// The arrow points the way the medium flows: into the run at an end whose connector has
        /// flow In, out of it at any other open end. Its two lines, 3 mm on paper, open at the
        /// angle typed in the dialog (degrees) around the tip at the end point.
        /// </summary>
        private void form_generate(object sender, EventArgs e)
        {
            sendItem item = sender as sendItem;
            double half = double.Parse(item.txtUhel.Text) * Math.PI / 360;
            List<int> systems = item.cbListSystem.CheckedItems.OfType<MEPSystem>().Select(p => p.Id.IntegerValue).ToList();

            Transaction trans = new Transaction(document, "Smer proudeni");
            trans.Start();
            foreach (Autodesk.Revit.DB.View v in item.cbListView.CheckedItems.OfType<Autodesk.Revit.DB.View>())
            {
                double delka = 3 / 304.8 * v.Scale;
                List<MEPCurve> curves = new FilteredElementCollector(document, v.Id).OfClass(typeof(MEPCurve)).OfType<MEPCurve>()
                    .Where(p => p.MEPSystem != null && systems.Contains(p.MEPSystem.Id.IntegerValue)).ToList();
                foreach (MEPCurve mep in curves)
                {
                    Curve curve = (mep.Location as LocationCurve).Curve;
                    foreach (Connector con in mep.ConnectorManager.Connectors)
                    {
                        if (con.ConnectorType != ConnectorType.End || con.IsConnected) continue;
                        XYZ other = curve.GetEndPoint(0).IsAlmostEqualTo(con.Origin) ? curve.GetEndPoint(1) : curve.GetEndPoint(0);
                        XYZ d = con.Direction == FlowDirectionType.In ? other - con.Origin : con.Origin - other;
                        d = new XYZ(d.X, d.Y, 0);
                        if (d.IsZeroLength()) continue;
                        d = d.Normalize();
                        foreach (double a in new double[] { half, -half })
                        {
                            XYZ back = new XYZ(-d.X * Math.Cos(a) + d.Y * Math.Sin(a), -d.Y * Math.Cos(a) - d.X * Math.Sin(a), 0);
                            document.Create.NewDetailCurve(v, Line.CreateBound(con.Origin, con.Origin + back * delka));
                        }
                    }
                }
            }
            trans.Commit();
        }
    }
}
