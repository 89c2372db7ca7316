/*
 * Splits each selected straight duct or pipe into pieces of a fixed length and joins the pieces
 * with union fittings. Execute opens a settings dialog whose split event reads the lengths and
 * walks the selection. For each curve, getSpojka measures the coupling length in a trial
 * transaction that is rolled back. If that gives 0, a second dialog asks the user for it.
 * splitMepCurve then lays copies made by Duplicate along the axis and reconnects the neighbours.
 * It also rebuilds the branch takeoffs and deletes the original curve. The lengths and the mark
 * counter are fields shared by these steps.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using System.Windows.Interop;
using System.Diagnostics;
using System.Windows.Forms;
using Autodesk.Revit.UI.Selection;
using Autodesk.Revit.Attributes;
using WelneVia;
using WindowHandle = Optimal.WindowHandle;

namespace DuctSplitter
{
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]
    class Splitter : IExternalCommand
    {
        public UIApplication uiApp;
        public UIDocument uiDoc;
        public Document document;
        public Autodesk.Revit.DB.View view;

        /// <summary>
        /// Maximum piece lengths for rectangular duct, round duct and pipe, in feet. They are set
        /// by f_split from the dialog.
        /// </summary>
        private double delkaRect = 0;
        private double delkaRound = 0;
        private double delkaPipe = 0;

        /// <summary>
        /// Running suffix for the "NCHM_" mark written on each created coupling. It is reset in
        /// each Execute, so the marks count up across all curves split in one run.
        /// </summary>
        private int NCHM_Number = 1;

        /// <summary>
        /// Static, so the process main window handle is looked up only once and reused as the owner
        /// of every dialog.
        /// </summary>
        private static WindowHandle _hWndRevit = null;


        public Result Execute(Autodesk.Revit.UI.ExternalCommandData commandData,
          ref string message, Autodesk.Revit.DB.ElementSet elements)
        {
            // Resets the mark numbering and caches the application, document and view used by the
            // other methods. The command itself changes nothing in the model.
            NCHM_Number = 1;
            uiApp = commandData.Application;
            uiDoc = uiApp.ActiveUIDocument;
            document = uiDoc.Document;
            view = document.ActiveView;
            List<Autodesk.Revit.DB.MEPCurve> selectedCurves = uiDoc.Selection.Elements.OfType<Autodesk.Revit.DB.MEPCurve>().ToList();
            foreach (Element e in selectedCurves)
            {
                uiDoc.Selection.Elements.Add(e);
            }
            if (null == _hWndRevit)
            {
                System.Diagnostics.Process p = System.Diagnostics.Process.GetCurrentProcess();
                IntPtr h = p.MainWindowHandle;
                _hWndRevit = new WindowHandle(h);
            }
            using (SettingsForm sf = new SettingsForm())
            {

                {
                    // Defaults are in millimetres. f_split converts them before use.
                    sf.txtRectDelka.Text = "1500";
                    sf.txtRoundDelka.Text = "3000";
                    sf.txtPipeDelka.Text = "3000";
                    sf.split += new EventHandler(f_split);
                }

                sf.ShowDialog(_hWndRevit);

            }


            // Succeeded is returned whatever the dialog did, because the splitting happens inside
            // the split event while the dialog is open.
            return Autodesk.Revit.UI.Result.Succeeded;
        }

        /// <summary>
        /// Measures the length a union fitting adds, in feet, by building one on two throwaway
        /// copies of the curve. The caller wraps this in a transaction and rolls it back, so
        /// nothing stays in the model. It returns 0 on any exception or when no length is found.
        /// </summary>
        private double getSpojka(MEPCurve c)
        {
            try
            {
                MEPCurve c1 = Duplicate(c) as MEPCurve;
                MEPCurve c2 = Duplicate(c) as MEPCurve;
                int i = 0;
                Connector conn0 = null;
                Connector conn1 = null;
                // The copy's end connectors are moved to X 0 and X 5. The second copy below spans
                // 5 to 10, so the copies meet at X 5, where the fitting is made.
                foreach (Connector conn in c1.ConnectorManager.Connectors)
                {
                    if (conn.ConnectorType == ConnectorType.End)
                    {
                        if (i == 0)
                        {
                            conn.Origin = new XYZ(0, 0, 0);
                        }
                        else
                        {
                            conn.Origin = new XYZ(5, 0, 0);
                            conn0 = conn;
                        }
                        i++;
                    }
                }
                i = 0;
                foreach (Connector conn in c2.ConnectorManager.Connectors)
                {
                    if (conn.ConnectorType == ConnectorType.End)
                    {
                        if (i == 0)
                        {
                            conn.Origin = new XYZ(5, 0, 0);
                            conn1 = conn;
                        }
                        else
                        {
                            conn.Origin = new XYZ(10, 0, 0);
                        }
                        i++;
                    }
                }
                FamilyInstance fi0 = document.Create.NewUnionFitting(conn0, conn1);
                // Tries several length parameter names in turn, because fitting families name the
                // parameter differently. The first one present wins.
                Parameter length = fi0.get_Parameter("Length01");
                if (length != null)
                {
                    return length.AsDouble();
                }
                length = fi0.get_Parameter("Length");
                if (length != null)
                {
                    return length.AsDouble();
                }
                length = fi0.get_Parameter("Duct Length");
                if (length != null)
                {
                    return length.AsDouble();
                }
                length = fi0.get_Parameter("Délka potrubí");
                if (length != null)
                {
                    return length.AsDouble();
                }
                // Fallback when no named parameter exists: the distance between the fitting's
                // first two connectors. With fewer than two it is 0.
                List<XYZ> coni = new List<XYZ>();
                if (fi0.MEPModel != null)
                {
                    foreach (Connector conn in fi0.MEPModel.ConnectorManager.Connectors)
                    {
                        coni.Add(conn.Origin);
                    }
                    if (coni.Count >= 2)
                    {
                        return coni[0].DistanceTo(coni[1]);
                    }
                }
            }
            catch (Exception ex)
            {
                return 0;
            }
            return 0;
        }

        private void f_split(object sender, EventArgs e)
        {
            // The texts are parsed as numbers in millimetres. Non-numeric text makes double.Parse
            // throw here.
            delkaRect = Utils.getFeet(double.Parse((sender as SettingsForm).txtRectDelka.Text));
            delkaRound = Utils.getFeet(double.Parse((sender as SettingsForm).txtRoundDelka.Text));
            delkaPipe = Utils.getFeet(double.Parse((sender as SettingsForm).txtPipeDelka.Text));
            List<Autodesk.Revit.DB.MEPCurve> selectedCurves = uiDoc.Selection.Elements.OfType<Autodesk.Revit.DB.MEPCurve>().ToList();
            // Nothing is done when the selection holds no MEP curve.
            if (selectedCurves.Count <= 0)
                return;
            splitMepCurves();
        }

        private void splitMepCurves()
        {
            foreach (Element el in uiDoc.Selection.Elements)
            {
                if (el as MEPCurve == null)
                {
                    continue;
                }
                // Flexible ducts and pipes are skipped; splitMepCurve needs a straight Line
                // location.
                if (el is Autodesk.Revit.DB.Mechanical.FlexDuct || el is Autodesk.Revit.DB.Plumbing.FlexPipe)
                {
                    continue;
                }
                MEPCurve c = el as MEPCurve;
                double maxDelka = 1500;
                if (el is Autodesk.Revit.DB.Plumbing.Pipe)
                {
                    maxDelka = delkaPipe;
                }
                else
                {
                    // Round and rectangular duct are told apart by whether reading Diameter
                    // throws. A throw selects the rectangular length.
                    try
                    {
                        double diameter = (el as MEPCurve).Diameter;
                        maxDelka = delkaRound;
                    }
                    catch
                    {
                        maxDelka = delkaRect;
                    }
                }

                //finding out spojka size
                Transaction t2 = new Transaction(document);
                // Rolled back right after the measurement, so the two copies and the trial fitting
                // vanish.
                t2.Start("get size");
                double spojkaSize = getSpojka(c);
                t2.RollBack();
                // When no coupling length could be measured, the user types one. f_onSet then
                // splits this curve with it, while the dialog is still open.
                if (spojkaSize == 0)
                {
                    var sf = new SpojkaForm();
                    sf.delka = maxDelka;
                    sf.d = c;
                    sf.lblDuctName.Text = c.Name.Trim();
                    sf.onSet += new EventHandler(f_onSet);
                    sf.ShowDialog(_hWndRevit);

                }
                else
                {
                    splitMepCurve(c, spojkaSize, maxDelka);
                }
            }
        }

        private void f_onSet(object sender, EventArgs e)
        {
            var sf = (sender as SpojkaForm);

            
            // The typed value is in millimetres. Dividing by 304.8 gives feet, the unit of the
            // curve geometry.
            splitMepCurve(sf.d, double.Parse(sf.txtSpojka.Text) / 304.8, sf.delka);
        }

        /// <summary>
        /// Lays pieces of length delka, each followed by a gap of length spojka, from the curve's
        /// start point. The gaps receive union fittings. For example, a 10 ft curve with delka 4.92
        /// and spojka 0.1 gives truncate(10 / 5.02) = 1 full piece. The 4.98 ft left over becomes a
        /// last piece.
        /// </summary>
        private void splitMepCurve(MEPCurve d, double spojka, double delka)
        {
            LocationCurve curve = d.Location as LocationCurve;
            double delkaKanalu = curve.Curve.Length ;
            double cntElementu = Math.Truncate(delkaKanalu / (delka + spojka));
            // A curve shorter than one piece plus one coupling is left untouched.
            if (cntElementu == 0) return;
            // An exception leaves through the using, which rolls the split back.
            using Transaction t = new Transaction(document);
            t.Start("tr");
            // The location is cast to Line, so the curve must be straight. Every point below is p0
            // plus a multiple of this direction.
            XYZ direction = (curve.Curve as Autodesk.Revit.DB.Line).Direction;
            XYZ p0 = curve.Curve.GetEndPoint(0);
            bool p0hasReducer = false;
            
            List<Connector> spojkaList = new List<Connector>();
            List<Joins> origFitings = new List<Joins>();
            // End connectors collect the connectors of neighbouring elements, which are reattached
            // to the outermost new ends. Curve connectors are branch taps, each recorded with its
            // fitting so the fitting can be deleted and rebuilt on the right piece.
            foreach (Connector conn in d.ConnectorManager.Connectors)
            {
                if (conn.ConnectorType == ConnectorType.End)
                {
                    List<Connector> refs = conn.AllRefs.OfType<Connector>().ToList();
                    foreach (Connector c in refs.Where(p => p.Owner.Id.IntegerValue!=d.Id.IntegerValue))
                    {
                        if (conn.Origin.IsAlmostEqualTo(p0))
                        {
                            p0hasReducer = true;
                        }
                       
                        spojkaList.Add(c);
                    }
                }
                
                if (conn.ConnectorType == ConnectorType.Curve)
                {
                    Joins j = new Joins();
                    j.point = conn.Origin;
                    List<Connector> refs = conn.AllRefs.OfType<Connector>().ToList();
                    foreach (Connector c in refs)
                    {
                        Element f = c.Owner;
                        if (f is FamilyInstance)
                        {
                            j.el = f;
                            FamilyInstance fi = f as FamilyInstance;
                            // A branch connector joined to nothing gives no far side; such a
                            // fitting is deleted below with no takeoff rebuilt for it.
                            foreach (Connector conn1 in fi.MEPModel.ConnectorManager.Connectors)
                            {
                                Connector far = conn1.AllRefs.OfType<Connector>().FirstOrDefault();
                                if (far != null && far.Owner.Id.IntegerValue != d.Id.IntegerValue)
                                {
                                    j.c = far;
                                }
                            }
                        }
                    }

                    origFitings.Add(j);
                }


            }
            
           
            XYZ p1 = new XYZ();
            p1 = p0.Add(direction.Multiply(delka));
            Connector start = null;
            Dictionary<Connector, Connector> endConns = new Dictionary<Connector, Connector>();
            Connector c0 = null;
            Connector c1 = null;
            XYZ co0 = new XYZ();
            XYZ co1 = new XYZ();
            List<MEPCurve> lastDelkaKanal = new List<MEPCurve>();
            for (int k = 1; k <= cntElementu; k++)
            {
                // Each piece is a copy of the original. Its first enumerated connector is moved to
                // p0 and the other to p1, so the connector order decides which end is the start.
                MEPCurve d1 = Duplicate(d) as MEPCurve;
                lastDelkaKanal.Add(d1);
                int i = 0;
                foreach (Connector conn in d1.ConnectorManager.Connectors)
                {
                    if (i == 0)
                    {
                        conn.Origin = new XYZ(p0.X, p0.Y, p0.Z);
                        // The first piece's start, and the end of the latest piece, are kept as
                        // the outer ends of the whole run.
                        if (k == 1)
                        {
                            co0 = new XYZ(p0.X, p0.Y, p0.Z);
                            c0 = conn;
                        }
                    }
                    else
                    {
                        conn.Origin = new XYZ(p1.X, p1.Y, p1.Z);
                        start = conn;
                        co1 = new XYZ(p1.X, p1.Y, p1.Z);
                        c1 = conn;
                    }
                    i++;
                }
                // Skips one coupling gap, then one piece length, for the next piece.
                p0 = p1.Add(direction.Multiply(spojka));
                p1 = p0.Add(direction.Multiply(delka));
            }
            //last element, from what is left after the full pieces and their couplings; when
            // nothing is left there is no last piece (a piece of length 0 cannot be made)
            if (cntElementu * delka + cntElementu * spojka < delkaKanalu)
            {
                MEPCurve d1 = Duplicate(d) as MEPCurve;
                lastDelkaKanal.Add(d1);
                int i = 0;
                foreach (Connector conn in d1.ConnectorManager.Connectors)
                {
                    if (i == 0)
                    {
                        conn.Origin = new XYZ(p0.X, p0.Y, p0.Z);
                    }
                    else
                    {
                        // The remainder length; in the 10 ft example, 10 - 5.02 = 4.98. c1 moves
                        // to this piece's end, so the run's outer end stays at the original end
                        // point.
                        double restLen = delkaKanalu - (cntElementu * delka + cntElementu * spojka);
                        conn.Origin = p0.Add(direction.Multiply(restLen));
                        co1 = new XYZ(conn.Origin.X, conn.Origin.Y, conn.Origin.Z);
                        c1 = conn;
                    }
                    i++;
                }
            }
            // The recorded origins are written back to the two outer connectors before they are
            // compared with the neighbours' connectors.
            c0.Origin = co0;
            c1.Origin = co1;
            //connect together
            if (c0 != null && c1 != null)
            {
                // A neighbour is reattached only when it lies within 0.0001 ft of an outer end. A
                // failed ConnectTo is ignored, so one bad neighbour does not stop the rest.
                foreach (Connector cnn in spojkaList)
                {
                    try
                    {
                        if(cnn.Origin.DistanceTo(c0.Origin)<0.0001)
                        {
                            c0.ConnectTo(cnn);
                        }
                        if (cnn.Origin.DistanceTo(c1.Origin) < 0.0001)
                        {
                            c1.ConnectTo(cnn);
                        }

                    }
                    catch (Exception ex)
                    {

                    }
                }
            }
            
            // The original tap fittings go before the takeoffs are rebuilt on the new pieces.
            foreach (Joins j in origFitings)
            {
                document.Delete(j.el.Id);
            }
            // Pairs each free connector with the first connector on another piece within one
            // coupling length (plus 0.00005 ft). Each pair then gets a union fitting. A connector
            // already joined from the other side reads as connected and is skipped, so each gap
            // gets one fitting.
            foreach (MEPCurve mc in lastDelkaKanal)
            {
                foreach (Connector conn in mc.ConnectorManager.Connectors)
                {
                    if (!conn.IsConnected)
                    {
                        Connector connToMatch = null;
                        foreach (MEPCurve mc2 in lastDelkaKanal)
                        {
                            if (mc.Id.IntegerValue == mc2.Id.IntegerValue)
                                continue;
                            foreach (Connector connToTest in mc2.ConnectorManager.Connectors)
                            {
                                double distance=connToTest.Origin.DistanceTo(conn.Origin);
                                if (distance <= spojka + 0.00005)
                                {
                                    connToMatch = connToTest;
                                    break;
                                }
                            }
                            if (connToMatch != null)
                            {
                                break;
                            }
                        }
                        if (connToMatch != null)
                        {
                            FamilyInstance f1 = document.Create.NewUnionFitting(conn, connToMatch);
                            // Marks the coupling "NCHM_1", "NCHM_2" and so on, when the fitting
                            // has a Mark parameter.
                            Parameter nchml = f1.get_Parameter(BuiltInParameter.ALL_MODEL_MARK);
                            if (nchml != null)
                            {
                                nchml.Set("NCHM_" + NCHM_Number);
                                NCHM_Number++;
                            }
                        }
                    }
                }
            }
            
            foreach (MEPCurve mc in lastDelkaKanal)
            {
                LocationCurve lc = mc.Location as LocationCurve;
                XYZ lc1 = lc.Curve.GetEndPoint(0);
                XYZ lc2 = lc.Curve.GetEndPoint(1);

                List<Joins> lj = new List<Joins>();

                // Sets the reach for matching taps: the diameter for round curves. Otherwise it is
                // the larger of width and height.
                double beka = 0;
                try
                {
                    beka = mc.Diameter;
                }
                catch
                {
                    beka = mc.Width;
                    if (mc.Height >= mc.Width)
                    {
                        beka = mc.Height;
                    }
                }
                foreach(Joins j in origFitings)
                {
                    if (j.c == null) continue;
                    // A branch is rebuilt on this piece when its far connector lies within that
                    // reach of the piece's axis. For example, with a 0.5 ft diameter, a connector
                    // 0.25 ft away qualifies.
                    double distance= lc.Curve.Distance(j.c.Origin);
                    if (distance <= beka)
                    {
                        document.Create.NewTakeoffFitting(j.c, mc);
                        lj.Add(j);
                    }
                }
                // Matched branches are removed, so a later piece cannot rebuild them a second
                // time.
                foreach (Joins j in lj)
                {
                    origFitings.Remove(j);
                }

            }



            // The original goes last, after every piece, fitting and takeoff has been made from
            // it. All changes are committed together.
            document.Delete(d.Id);
            document.Regenerate();
            t.Commit();
        }

        /// <summary>
        /// Copies an element in place. The element is grouped, a second instance of the group is
        /// placed at the same point, and that instance is ungrouped to free its member. The copy
        /// therefore has the original's position and type. It returns null if the placed group had
        /// no members.
        /// </summary>
        private Element Duplicate(Element origElement)
        {
            Group tempGroup = document.Create.NewGroup(new List<ElementId> { origElement.Id });
            LocationPoint tempGroupLocation = tempGroup.Location as LocationPoint;
            Group tempGroupPlaced = document.Create.PlaceGroup(tempGroupLocation.Point, tempGroup.GroupType);
            Element tempCopy = null;
            ICollection<ElementId> tempCopyIds = tempGroupPlaced.UngroupMembers();
            if (tempCopyIds.Count > 0)
            {
                tempCopy = document.GetElement(tempCopyIds.First());
            }
            // Dissolves the temporary group around the original and deletes the group type,
            // leaving only the original and its copy.
            tempGroup.UngroupMembers();
            document.Delete(tempGroupPlaced.GetTypeId());

            return tempCopy;
        }

        /// <summary>
        /// Returns the End connector of the set nearest to the point, by sorting the distances. It
        /// returns null when the set has no End connector.
        /// </summary>
        public Connector getCloseConnector(ConnectorSet cons, XYZ point)
        {
            Dictionary<double, Connector> connDict = new Dictionary<double, Connector>();
            double z;


            foreach (Connector kon in cons.OfType<Connector>().Where(p=>p.ConnectorType==ConnectorType.End).ToList())
            {
                z = point.DistanceTo(kon.Origin);
                connDict.Add(z, kon);
            }
            var t = connDict.Keys.OrderBy(k => k);
            foreach (double a in t)
            {
                return connDict[a];
            }
            return null;
        }
    }
}
