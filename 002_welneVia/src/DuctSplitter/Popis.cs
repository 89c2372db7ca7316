/*
 * Numbers the pipes or ducts of one connected run. The user picks a starting curve, and at a
 * branch a neighbour that sets the direction; a form then supplies the first number. Every curve
 * reached through connectors and fittings of the same system type gets a Mark, shared by all
 * curves of equal type and length. Execute stores the picked curve, system type and direction in
 * fields that the form's onSelect handler and the traversal read later. getMEPCurves walks the
 * network recursively with getConnectedElem, and the marks are written while the modal form is
 * open inside Execute.
 */
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.Exceptions;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Windows.Forms;
using WindowHandle = Optimal.WindowHandle;

namespace DuctSplitter
{
    /// <summary>
    /// Automatic mode makes Revit wrap Execute in a transaction, which the Mark writes in
    /// f_onSelect rely on, since they run while the dialog is shown inside Execute.
    /// </summary>
    [Transaction(TransactionMode.Automatic), Regeneration(RegenerationOption.Manual)]
    class Popis : IExternalCommand
    {
        public UIApplication uiApp;
        public UIDocument uiDoc;
        public Document document;
        public Autodesk.Revit.DB.View view;
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            uiApp = commandData.Application;
            uiDoc = uiApp.ActiveUIDocument;
            document = uiDoc.Document;
            view = document.ActiveView;
            // The Revit main window handle is cached in a static field once and used as owner of
            // the modal form.
            if (null == _hWndRevit)
            {
                Process thisProcess = Process.GetCurrentProcess();
                IntPtr revitHandle = thisProcess.MainWindowHandle;
                _hWndRevit = new WindowHandle(revitHandle);
            }

            Reference reference1 = uiDoc.Selection.PickObject(ObjectType.Element, new SelectionFilter(), "Select first duct or pipe");
            Element element1 = document.GetElement(reference1);
            // A pick that is not an MEPCurve ends the command as failed.
            if (!(element1 is MEPCurve))
                return Result.Failed;
            mc = element1 as MEPCurve;

            // The system type becomes the filter for every neighbour lookup; when the parameter is
            // missing it stays null.
            Parameter st = mc.get_Parameter("System Type");
            if (st != null)
            {
                systemType = st.AsElementId();
            }
            
            // Only End connectors count here; more than one curve beyond them means a branch, so
            // the user must choose which neighbour the numbering follows.
            List<MEPCurve> connected = getConnectedElem(mc, ConnectorType.End);
            if (connected.Count > 1)
            {
                TaskDialog.Show("Plumbing description", "Selected element has more than one connections.\nPlease select second one for direction of description");
                Reference reference2 = uiDoc.Selection.PickObject(ObjectType.Element, new SelectionFilter(), "Select second duct or pipe");
                MEPCurve mc2 = document.GetElement(reference2) as MEPCurve;
                // The second pick is accepted only if it is one of those end neighbours; its id
                // then restricts the first traversal step.
                var tmp = connected.Where(p => p.Id == mc2.Id).ToList();
                if (tmp.Count > 0)
                {
                    selectedDirection = mc2.Id;
                }
                else
                {
                    TaskDialog.Show("Plumbing description", "Selected element is not connected to the first selected duct or pipe.");
                    return Result.Failed;
                }
            }
            
            
            PopisForm popisForm = new PopisForm();
            try
            {
                
                // Numbering starts at 1 unless the user edits the field before the form raises
                // onSelect.
                popisForm.txtIndex.Text = "1";
                popisForm.onSelect += f_onSelect;
                popisForm.ShowDialog(_hWndRevit);
            }
            finally
            {
                popisForm.Dispose();
            }
                return Result.Succeeded;
        }

        public ElementId systemType = null;
        public ElementId selectedDirection = null;
        private void f_onSelect(object sender, EventArgs e)
        {
            // int.Parse throws if the text is not a whole number.
            int num = int.Parse((sender as PopisForm).txtIndex.Text);
            // The start curve is marked visited first, so the traversal does not add it again and
            // it is numbered first.
            trubky.Add(mc.Id);
            List<ElementId> mepc = getMEPCurves(mc);
            List<DuctTypes> types = new List<DuctTypes>();
            foreach (ElementId nr in mepc)
            {
                MEPCurve curve = document.GetElement(nr) as MEPCurve;
                DuctTypes type = null;
                Parameter p = curve.get_Parameter("Length");
                if (p != null)
                {
                    var val = p.AsDouble();
                    // Curves share a mark when they have the same type and a length within a small
                    // tolerance of an earlier group. For example, start 1 with lengths 3 type A, 3
                    // type A, 5 type A and 3 type B gives marks 1, 1, 2 and 3.
                    foreach (DuctTypes t in types)
                    {
                        var ts = t.length - val;
                        if ((ts > -0.00001) && (ts < 0.0001) && t.typeID == curve.GetTypeId())
                        {
                            type = t;
                            break;
                        }
                    }
                    if (type == null)
                    {
                        type = new DuctTypes();
                        type.length = val;
                        type.typeID = curve.GetTypeId();
                        // Each new group takes the current number, and the counter advances only
                        // for new groups, so marks run consecutively.
                        type.markID = num;
                        types.Add(type);
                        num++;
                    }
                    // A curve without a Mark parameter still creates its group but receives no
                    // mark.
                    Parameter mark = curve.get_Parameter("Mark");
                    if (mark != null)
                    {
                        mark.Set(type.markID.ToString());
                    }
                }
            }
        }

        public MEPCurve mc = null;
        /// <summary>
        /// Visited list for the traversal, filled in the order curves are reached, which is also
        /// the order they are numbered.
        /// </summary>
        private List<ElementId> trubky = new List<ElementId>();

        private static WindowHandle _hWndRevit = null;
        /// <summary>
        /// Depth-first walk over curves connected through any connector. It appends to trubky and
        /// returns that same list, so the values returned by the recursive calls are not needed.
        /// </summary>
        public List<ElementId> getMEPCurves(MEPCurve mc)
        {
            List<MEPCurve> connected = getConnectedElem(mc, ConnectorType.AllModes);
            // The chosen direction prunes only the first level: every other neighbour of the start
            // curve is dropped, then the field is cleared so deeper calls see all neighbours.
            if (selectedDirection != null)
            {
                List<MEPCurve> tmp = connected.Where(p => p.Id != selectedDirection).ToList();
                foreach (MEPCurve t in tmp)
                {
                    connected.Remove(t);
                }
                selectedDirection = null;
            }
            foreach (MEPCurve curve in connected)
            {
                // The visited check keeps loops in the network from recursing forever.
                if (!(trubky.Contains(curve.Id)))
                {
                    trubky.Add(curve.Id);
                    getMEPCurves(curve);
                }                
            }
            return trubky;
        }

        /// <summary>
        /// Returns curves of the stored system type joined to cur, either directly or through a
        /// single family instance such as a fitting. A curve can appear more than once if several
        /// connectors reach it.
        /// </summary>
        private List<MEPCurve> getConnectedElem(MEPCurve cur, ConnectorType conType)
        {
            List<MEPCurve> list = new List<MEPCurve>();
            foreach (Connector c in cur.ConnectorManager.Connectors)
            {
                if (conType != ConnectorType.AllModes)
                {
                    if (c.ConnectorType != conType)
                        continue;
                }
                var ccons = c.AllRefs.OfType<Connector>().ToList();
                foreach (Connector cc in ccons)
                {
                    // AllRefs can include connectors owned by cur itself, so the owner is compared
                    // to skip them.
                    if (cc.Owner.Id != cur.Id)
                    {
                        if (cc.Owner is MEPCurve)
                        {
                            var mepc = cc.Owner as MEPCurve;
                            Parameter st = mepc.get_Parameter("System Type");
                            if (st != null)
                            {
                                var id = st.AsElementId();
                                if (id == systemType)
                                {
                                    list.Add(cc.Owner as MEPCurve);
                                }
                            }
                        }
                        // For a fitting, its connectors are followed one step further, and curves
                        // on them other than cur count as neighbours. A fitting joined to another
                        // fitting is not followed.
                        if (cc.Owner is FamilyInstance)
                        {
                            var fi = cc.Owner as FamilyInstance;
                            foreach (Connector cInst in fi.MEPModel.ConnectorManager.Connectors)
                            {
                                var ccCons = cInst.AllRefs.OfType<Connector>().ToList();
                                foreach (Connector ccCon in ccCons)
                                {
                                    if ((ccCon.Owner.Id != fi.Id) && (ccCon.Owner.Id != cur.Id))
                                    {
                                        if (ccCon.Owner is MEPCurve)
                                        {
                                            var mepc = ccCon.Owner as MEPCurve;
                                            Parameter st = mepc.get_Parameter("System Type");
                                            if (st != null)
                                            {
                                                var id = st.AsElementId();
                                                if (id == systemType)
                                                {
                                                    list.Add(ccCon.Owner as MEPCurve);
                                                }
                                            }
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return list;
        }

    }

    /// <summary>
    /// Grouping key of length and type id, plus the mark assigned to that group.
    /// </summary>
    public class DuctTypes
    {
        public double length;
        public ElementId typeID;
        public int markID;
    }
}
