/*
 * Numbers a connected run of ducts or pipes with shared marks, grouping same-sized parts under one
 * number. Execute lets the user pick a start element, records its system type and, when it has
 * more than one end neighbour, asks which branch to follow. It then opens PopisForm, and the
 * form's select handler does the rest. The handler walks the run depth first through getMEPCurves,
 * getStartPoint and getConnectedElem, collecting ids in trubky in walk order. It then groups the
 * elements by type and size and writes prefix, padded number and suffix into each mark. The
 * running counter is kept in WelneVia.Application, so numbering carries over between runs.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using System;
using System.Collections.Generic;

using System.Diagnostics;
using System.Linq;
using System.Text;

using Autodesk.Revit.Attributes;
using Autodesk.Revit.UI.Selection;
using WindowHandle = Optimal.WindowHandle;

namespace DuctSplitter
{
    /// <summary>
    /// The command writes the marks in its own transaction, opened in the form's select handler.
    /// </summary>
    [Regeneration(RegenerationOption.Manual)]
    [Transaction(TransactionMode.Manual)]
    class PopisKonce : IExternalCommand
    {
        public UIApplication uiApp;
        public UIDocument uiDoc;
        public Document document;
        public View view;
        /// <summary>
        /// System type of the picked element. The walk follows only neighbours whose duct or piping
        /// system type has this same id.
        /// </summary>
        public ElementId systemType = null;

        /// <summary>
        /// Neighbour chosen by the user when the start has several end neighbours. The first
        /// getMEPCurves call uses it and then clears it.
        /// </summary>
        public ElementId selectedDirection = null;


        /// <summary>
        /// Id of the picked element, which is the root of the walk.
        /// </summary>
        public ElementId mc = null;

        /// <summary>
        /// Visited element ids in walk order. It also serves as the visited set that stops the
        /// recursion from revisiting elements.
        /// </summary>
        List<ElementId> trubky = new List<ElementId>();

        /// <summary>
        /// Revit main window handle used to parent the form. It is static, so it is looked up once
        /// and reused by later runs in the same process.
        /// </summary>
        static WindowHandle _hWndRevit = null;

        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            uiApp = commandData.Application;
            uiDoc = uiApp.ActiveUIDocument;
            document = uiDoc.Document;
            view = document.ActiveView;
            if (null == _hWndRevit)
            {
                Process p = Process.GetCurrentProcess();
                IntPtr h = p.MainWindowHandle;
                _hWndRevit = new WindowHandle(h);
            }


            Reference pick;
            try
            {
                // PickObject throws when the user cancels the pick, and the catch turns that into
                // a failed result carrying the localized message.
                pick = uiDoc.Selection.PickObject(ObjectType.Element, WelneVia.Application.LocalizationManager.GetString("Potrubi precislovani promt", WelneVia.Application.currentCulture));
            }
            catch
            {
                message = WelneVia.Application.LocalizationManager.GetString("Potrubi precislovani error1", WelneVia.Application.currentCulture);
                return Result.Failed;
            }


            Element el = document.GetElement(pick);
            mc = el.Id;
            // Duct system type is read first and piping system type second, so the command works
            // on both. An element with neither ends the command.
            Autodesk.Revit.DB.Parameter parElement = el.get_Parameter(BuiltInParameter.RBS_DUCT_SYSTEM_TYPE_PARAM);//bimDuct
            if (parElement == null)
                parElement = el.get_Parameter(BuiltInParameter.RBS_PIPING_SYSTEM_TYPE_PARAM);//bimPipe
            if (parElement != null)
                systemType = parElement.AsElementId();
            else
            {
                message = "System type not set";
                return Result.Failed;
            }

            // The origin serves as start point here because only the number of same-system
            // elements on end connectors matters, not their order.
            List<ElementId> connectedOnStart = getConnectedElem(el, ConnectorType.End, new XYZ());


            // More than one end neighbour means the run branches at the start, so the user must
            // choose the direction to follow.
            if (connectedOnStart.Count>1)
            {
                TaskDialog.Show(WelneVia.Application.LocalizationManager.GetString("Potrubi precislovani DialogHeadLine", WelneVia.Application.currentCulture), WelneVia.Application.LocalizationManager.GetString("Potrubi precislovani Msg1", WelneVia.Application.currentCulture));

                Reference directionPick = uiDoc.Selection.PickObject(ObjectType.Element, new SelectionFilterIds(connectedOnStart), WelneVia.Application.LocalizationManager.GetString("Potrubi precislovani promt1", WelneVia.Application.currentCulture));

                Element directionElement = document.GetElement(directionPick);

                // Checks the picked element against the candidate list again. Any other pick ends
                // the command as failed.
                List<ElementId> lst = connectedOnStart.Where(p => p == directionElement.Id).ToList();
                if (lst.Count>0)
                {
                    selectedDirection = directionElement.Id;
                }
                else
                {
                    TaskDialog.Show(WelneVia.Application.LocalizationManager.GetString("Potrubi precislovani DialogHeadLine", WelneVia.Application.currentCulture), WelneVia.Application.LocalizationManager.GetString("Potrubi precislovani Msg2", WelneVia.Application.currentCulture));
                    return Result.Failed;
                }

            }




            PopisForm f = new PopisForm();
            try
            {

                // The form proposes the next number, one above the stored counter. Whatever the
                // user leaves in the box becomes the counter in f_onSelect.
                f.txtIndex.Text = (WelneVia.Application.orderPopisSplitter + 1).ToString();

                // Marks are written only inside this handler. Closing the form without selecting
                // leaves the model untouched, and the command still reports success.
                f.onSelect += f_onSelect;
                f.ShowDialog(_hWndRevit);

            }
            finally
            {
                f.Dispose();
            }



            return Result.Succeeded;

        }

        Element getAirOut(Connector c, ElementId ownerID)
        {
            var refs = c.AllRefs.OfType<Connector>().ToList();
            foreach (var item in refs)
            {
                if (item.Owner.Id != ownerID)
                {
                    if (item.Owner is MEPCurve)
                    {
                        MEPCurve mc = item.Owner as MEPCurve;
                        foreach (Connector con in mc.ConnectorManager.Connectors)
                        {
                            var conRefs = con.AllRefs.OfType<Connector>().ToList();
                            foreach (Connector currentCon in conRefs)
                            {
                                if (currentCon.Owner.Id != ownerID && currentCon.Owner.Id != mc.Id)
                                {
                                    if (currentCon.Owner.Category.Id.IntegerValue == (int)BuiltInCategory.OST_DuctTerminal)
                                        return currentCon.Owner;
                                    else
                                        return getAirOut(currentCon, mc.Id);
                                }
                            }
                        }

                    }
                    if (item.Owner is FamilyInstance)
                    {
                        FamilyInstance mc = item.Owner as FamilyInstance;
                        foreach (Connector con in mc.MEPModel.ConnectorManager.Connectors)
                        {
                            var conRefs = con.AllRefs.OfType<Connector>().ToList();
                            foreach (Connector currentCon in conRefs)
                            {
                                if (currentCon.Owner.Id != ownerID && currentCon.Owner.Id != mc.Id)
                                {
                                    if (currentCon.Owner.Category.Id.IntegerValue == (int)BuiltInCategory.OST_DuctTerminal)
                                        return currentCon.Owner;
                                    else
                                        return getAirOut(currentCon, mc.Id);
                                }
                            }
                        }
                    }
                }
            }
            return null;
        }

        void f_onSelect(object sender, EventArgs e)
        {
            // The counter is reset to the number typed in the form, so the first new group gets
            // exactly that number. Text that is not an integer makes Int32.Parse throw.
            WelneVia.Application.orderPopisSplitter = Int32.Parse((sender as PopisForm).txtIndex.Text);
            trubky.Add(mc);
            // Fills trubky with the root followed by every same-system element reached from it.
            getMEPCurves(document.GetElement(mc));

            // Maps one point per element to its id. Only the values are used later, and the
            // enumeration follows insertion order.
            Dictionary<XYZ, ElementId> pointAirsSplitter = new Dictionary<XYZ, ElementId>();
            for (int i = 0; i < trubky.Count; i++)
            {

                Element el = document.GetElement(trubky[i]);
                if (el is FamilyInstance)
                {
                    // A fitting or other family instance is keyed by its location point.
                    pointAirsSplitter.Add((el.Location as LocationPoint).Point, el.Id);
                    continue;
                }
                XYZ start = (el.Location as LocationCurve).Curve.GetEndPoint(0);
                XYZ end = (el.Location as LocationCurve).Curve.GetEndPoint(1);

                // A curve is keyed by the end farther from the next element in walk order. For
                // example, a curve from (0,0,0) to (10,0,0) with a next fitting at (10.5,0,0) has
                // distances 10.5 and 0.5, so its start is the key.
                if (i + 1 < trubky.Count)
                {
                    Element next = document.GetElement(trubky[i + 1]);
                    if (next is FamilyInstance)
                    {
                        double distanceToStart = (next.Location as LocationPoint).Point.DistanceTo(start);
                        double distanceToEnd = (next.Location as LocationPoint).Point.DistanceTo(end);
                        if (distanceToStart > distanceToEnd)
                            pointAirsSplitter.Add(start, el.Id);
                        else
                            pointAirsSplitter.Add(end, el.Id);
                    }
                    else
                    {

                        double distanceToStart = (next.Location as LocationCurve).Curve.Distance(start);
                        double distanceToEnd = (next.Location as LocationCurve).Curve.Distance(end);
                        if (distanceToStart > distanceToEnd)
                            pointAirsSplitter.Add(start, el.Id);
                        else
                            pointAirsSplitter.Add(end, el.Id);
                    }

                }
                // A curve with no neighbour of the same system is the whole run; either end keys it.
                else if (i == 0)
                    pointAirsSplitter.Add(start, el.Id);
                else
                {
                    // The last curve is compared with its predecessor. Against a fitting the
                    // farther end is taken; against a curve the nearer end is taken, since start
                    // wins when distanceToStart is smaller.
                    Element prev = document.GetElement(trubky[i - 1]);
                    if (prev is FamilyInstance)
                    {
                        double distanceToStart = (prev.Location as LocationPoint).Point.DistanceTo(start);
                        double distanceToEnd = (prev.Location as LocationPoint).Point.DistanceTo(end);
                        if (distanceToStart > distanceToEnd)
                            pointAirsSplitter.Add(start, el.Id);
                        else
                            pointAirsSplitter.Add(end, el.Id);
                    }
                    else
                    {

                        double distanceToStart = (prev.Location as LocationCurve).Curve.Distance(start);
                        double distanceToEnd = (prev.Location as LocationCurve).Curve.Distance(end);
                        if (distanceToStart < distanceToEnd)
                            pointAirsSplitter.Add(start, el.Id);
                        else
                            pointAirsSplitter.Add(end, el.Id);
                    }


                }
            }
            // Groups found so far. The list is local to this call, so matching never reaches marks
            // written in earlier runs.
            List<Types> types = new List<Types>();
            // An exception leaves through the using, which rolls the marks back.
            using Transaction t = new Transaction(document, "Popis");
            t.Start();
            foreach (var kvp in pointAirsSplitter)
            {

                Element airEl = document.GetElement(kvp.Value);
                // A mark containing "NCHM" keeps its value, and its element takes no number and
                // joins no group.
                Autodesk.Revit.DB.Parameter parElement = airEl.get_Parameter(BuiltInParameter.ALL_MODEL_MARK);
                if (parElement != null)
                {
                    string name = parElement.AsString();
                    if (name != null && name.Contains("NCHM")) continue;
                }

                Types type = null;

                double width = 0;
                double height = 0;
                double length = 0;

                if (airEl is FamilyInstance)
                {
                    // Family instances are sized by the X and Y extents of their bounding box in
                    // the active view, in model coordinates. Their length stays 0.
                    BoundingBoxXYZ bbox = airEl.get_BoundingBox(view);
                    width = Math.Abs(bbox.Max.X - bbox.Min.X);
                    height = Math.Abs(bbox.Max.Y - bbox.Min.Y);
                }
                else if (airEl.get_Parameter("Length") != null) length = airEl.get_Parameter("Length").AsDouble();
                foreach (var air in types)
                {
                    if (airEl is FamilyInstance)
                    {
                        var dWidth = air.width - width;
                        var dHeigth = air.height - height;
                        // The tolerance window runs from -0.00001 to 0.0001 and also requires the
                        // same type id. With a stored width of 1.0, a width of 0.99995 gives
                        // 0.00005 and matches, while 1.00005 gives -0.00005 and does not.
                        if (dWidth > -0.00001 && dWidth < 0.0001 && dHeigth > -0.00001 && dHeigth < 0.0001 && air.typeID == airEl.GetTypeId())
                        {
                            type = air;
                            break;
                        }
                    }
                    // Curves of the same type id are matched by length within the same tolerance
                    // window.
                    if (airEl is MEPCurve)
                    {

                        Autodesk.Revit.DB.Parameter parLength = airEl.get_Parameter("Length");
                        if (parLength != null)
                        {
                            var dLength = air.length - length;
                            if (dLength > -0.00001 && dLength < 0.0001 && air.typeID == airEl.GetTypeId())
                            {
                                type = air;
                                break;
                            }
                        }
                    }
                }

                // A new group takes the current counter, and then the counter goes up by one. For
                // example, with a counter of 5, two new groups get 5 and 6, and the counter is
                // left at 7. The counter lives in WelneVia.Application, so it carries over to
                // the next run.
                if (type == null)
                {
                    type = new Types();
                    type.width = width;
                    type.height = height;
                    type.typeID = airEl.GetTypeId();
                    type.length = length;
                    type.markID = WelneVia.Application.orderPopisSplitter;
                    types.Add(type);
                    WelneVia.Application.orderPopisSplitter++;
                }
                // Only elements that have a mark parameter get written, though they have already
                // used up a number above.
                if (parElement != null)

                    parElement.Set((sender as PopisForm).tbxPrefix.Text + type.markID.ToString().PadLeft((int)(sender as PopisForm).numPadding.Value, '0') + (sender as PopisForm).tbxSuffix.Text);

            }
            // All marks land in this one commit.
            t.Commit();
        }

        /// <summary>
        /// Walks depth first from mc, adding each unvisited same-system neighbour to trubky before
        /// recursing into it. It returns the shared trubky list, not a fresh one.
        /// </summary>
        public List<ElementId> getMEPCurves(Element mc)
        {


            XYZ startPoint = null;
            List<ElementId> inElements = new List<ElementId>();

            if (selectedDirection != null)
            {
                // The start point is the end of mc farther from the chosen neighbour, or the
                // location point when mc is a fitting.
                startPoint = getStartPoint(mc, document.GetElement(selectedDirection), null);
                inElements = getConnectedElem(mc, ConnectorType.End, startPoint);
                // Among end neighbours only the chosen branch is kept, and the other branches at
                // the start are dropped.
                List<ElementId> ToDelete = inElements.Where(p => (p != selectedDirection)).ToList();
                foreach (ElementId item in ToDelete)
                {
                    inElements.Remove(item);
                }
                // Cleared so that only the root call restricts direction; deeper calls follow
                // every connector.
                selectedDirection = null;
                List<ElementId> IntElements;
                IntElements = getConnectedElem(mc, ConnectorType.Curve, startPoint);
                // Neighbours on curve connectors, such as taps along mc, are placed ahead of the
                // chosen branch and visited first.
                inElements.InsertRange(0, IntElements);
            }
            else
            {
                // trubky.Last() is the most recently added element. Both callers add an element
                // just before walking it.
                startPoint = getStartPoint(mc, null, document.GetElement(trubky.Last()));
                // Neighbours come back ordered by how close their connector lies to startPoint,
                // which sets the depth-first visiting order.
                inElements = getConnectedElem(mc, ConnectorType.AllModes, startPoint);
            }

            foreach (var el in inElements)
            {
                // The Contains check keeps each element once and stops closed loops of ducts from
                // recursing forever.
                if (!trubky.Contains(el))
                {
                    trubky.Add(el);
                    getMEPCurves(document.GetElement(el));
                }
            }
            return trubky;
        }

        /// <summary>
        /// Picks a reference point on elWorking. A family instance gives its location point. With
        /// elNext, a curve gives the end farther from elNext; with only elPrev, it gives the end
        /// nearer elPrev; with neither, it gives null.
        /// </summary>
        XYZ getStartPoint(Element elWorking, Element elNext, Element elPrev)
        {
            if (elWorking is FamilyInstance)
            {
                return (elWorking.Location as LocationPoint).Point;
            }
            else
            {
                XYZ start = (elWorking.Location as LocationCurve).Curve.GetEndPoint(0);
                XYZ end = (elWorking.Location as LocationCurve).Curve.GetEndPoint(1);
                double distance1;
                double distance2;
                if (elNext != null)
                {
                    if (elNext is FamilyInstance)
                    {
                        distance1 = (elNext.Location as LocationPoint).Point.DistanceTo(start);
                        distance2 = (elNext.Location as LocationPoint).Point.DistanceTo(end);
                        if (distance1 > distance2) return start;
                        else return end;
                    }
                    else
                    {
                        distance1 = (elNext.Location as LocationCurve).Curve.Distance(start);
                        distance2 = (elNext.Location as LocationCurve).Curve.Distance(end);
                        if (distance1 > distance2) return start;
                        else return end;
                    }
                }
                else if (elPrev != null)
                {
                    if (elPrev is FamilyInstance)
                    {
                        distance1 = (elPrev.Location as LocationPoint).Point.DistanceTo(start);
                        distance2 = (elPrev.Location as LocationPoint).Point.DistanceTo(end);
                        if (distance1 > distance2) return end;
                        else return start;
                    }
                    else
                    {
                        distance1 = (elPrev.Location as LocationCurve).Curve.Distance(start);
                        distance2 = (elPrev.Location as LocationCurve).Curve.Distance(end);
                        if (distance1 > distance2) return end;
                        else return start;
                    }
                }
                else return null;
            }
        }

        /// <summary>
        /// Collects ids of same-system elements joined to el, ordered by the distance of el's own
        /// connector from startPoint. When conType is not AllModes, only connectors of that type
        /// count. Elements that are neither family instances nor MEP curves give an empty list.
        /// </summary>
        List<ElementId> getConnectedElem(Element el, ConnectorType conType, XYZ startPoint)
        {
            List<ElementId> connectedElements = new List<ElementId>();



            ConnectorSet conns = null;
            if (el is FamilyInstance)
            {
                conns = (el as FamilyInstance).MEPModel.ConnectorManager.Connectors;
            }
            if (el is MEPCurve)
            {
                conns = (el as MEPCurve).ConnectorManager.Connectors;
            }
            if (conns != null)
            {
                Dictionary<double, Connector> connector = new Dictionary<double, Connector>();
                foreach (Connector conEl in conns)
                {
                    try
                    {
                        // Connectors without an origin cannot be placed in the distance order and
                        // are skipped.
                        if (conEl.Origin == null)
                        {
                            continue;
                        }
                        // A null startPoint throws here, the outer catch skips that connector, and
                        // so the result is empty.
                        double distance = startPoint.DistanceTo(conEl.Origin);
                        try
                        {
                            connector.Add(distance, conEl);
                        }
                        catch (ArgumentException)
                        {
                            // Two connectors at the same distance would collide as dictionary
                            // keys, so a later one is nudged by a tiny amount (relative to the
                            // distance, so that it always moves the key) until its key is free,
                            // and still keeps its place in the sort.
                            while (connector.ContainsKey(distance))
                                distance += 0.00000000000001 * Math.Max(1, distance);
                            connector.Add(distance, conEl);
                        }
                    }
                    catch (Exception)
                    {
                    }



                }

                List<Connector> lstConnector;
                // Ascending distance puts the connectors nearest startPoint first.
                foreach (var c in connector.OrderBy(p => p.Key).ToList())
                {
                    // AllModes accepts every connector; any other type drops connectors of a
                    // different type.
                    if ((conType != ConnectorType.AllModes) && (c.Value.ConnectorType != conType)) continue;

                    lstConnector = c.Value.AllRefs.OfType<Connector>().ToList();

                    foreach (var con in lstConnector)
                    {
                        // AllRefs can point back at el's own connectors, and these are ignored.
                        if (con.Owner.Id == el.Id)
                            continue;
                        Autodesk.Revit.DB.Parameter parElement = con.Owner.get_Parameter(BuiltInParameter.RBS_DUCT_SYSTEM_TYPE_PARAM);//bimDuct
                        if (parElement == null)
                            parElement = con.Owner.get_Parameter(BuiltInParameter.RBS_PIPING_SYSTEM_TYPE_PARAM);//bimPipe
                        if (parElement != null)
                        {
                            ElementId systemTypeEl = parElement.AsElementId();
                            // An owner can be added more than once if it is reached through
                            // several refs. getMEPCurves removes repeats through its visited
                            // check.
                            if (systemTypeEl == systemType)
                                connectedElements.Add(con.Owner.Id);
                        }
                    }
                }
            }
            return connectedElements;
        }
    }

    /// <summary>
    /// Key of a mark group: size, type id and the number given to the group. Width and height are
    /// used for family instances and length for curves.
    /// </summary>
    public class Types
    {
        public double width;
        public double height;
        public double length;
        public ElementId typeID;
        public int markID;
    }


}
