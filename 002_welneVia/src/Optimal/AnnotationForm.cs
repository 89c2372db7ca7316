using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq; 
using System.Text; 
using System.Windows.Forms;
using System.Diagnostics;

using WelneVia;
using System.Runtime.InteropServices;

namespace Optimal
{
    public partial class AnnotationForm : System.Windows.Forms.Form
    {
        private bool isDuctSystem;

        public UIApplication uiApp;
        public UIDocument uidoc;
        public Document document;
        public Autodesk.Revit.DB.View view;

        private List<ElementId> IDS = new List<ElementId>();

        public AnnotationForm()
        {
            InitializeComponent();
        }

        /// <summary>
        /// Must be called after document and view are set, since both are used to list the systems
        /// visible in that view. Texts come from the localization manager, and both unit labels
        /// show the application unit.
        /// </summary>
        public void initForm()
        {
            Text = WelneVia.Application.LocalizationManager.GetString("PopisPotrubi Nadpis", WelneVia.Application.currentCulture);

            label1.Text = WelneVia.Application.LocalizationManager.GetString("PopisPotrubi VyberteSystem", WelneVia.Application.currentCulture);
            label2.Text = WelneVia.Application.LocalizationManager.GetString("PopisPotrubi VyberteSymbol", WelneVia.Application.currentCulture);
            label3.Text = WelneVia.Application.LocalizationManager.GetString("PopisPotrubi Vzdalenost", WelneVia.Application.currentCulture);
            label4.Text = WelneVia.Application.LocalizationManager.GetString("PopisPotrubi Prumer", WelneVia.Application.currentCulture);
            lblErrorVzdalenost.Text = WelneVia.Application.LocalizationManager.GetString("Error Number", WelneVia.Application.currentCulture);
            lblErrorPrumer.Text = WelneVia.Application.LocalizationManager.GetString("Error Number", WelneVia.Application.currentCulture);
            label5.Text = WelneVia.Application.Unit;
            label6.Text = WelneVia.Application.Unit;
            btnCreate.Text = WelneVia.Application.LocalizationManager.GetString("PopisPotrubi Vytvorit", WelneVia.Application.currentCulture);
            button1.Text = WelneVia.Application.LocalizationManager.GetString("PopisPotrubi Smazat", WelneVia.Application.currentCulture);
            cbKanalizace.Text = WelneVia.Application.LocalizationManager.GetString("PopisPotrubi cbKanalizace", WelneVia.Application.currentCulture);

            // Only systems with elements in this view are listed, sorted by name for the combo
            // box.
            ElementClassFilter systemFilter = new ElementClassFilter(typeof(MEPSystem));
            FilteredElementCollector collector = new FilteredElementCollector(document, view.Id);


            List<MEPSystem> systems = collector.WherePasses(systemFilter).OfType<MEPSystem>().ToList();

            cmbSystem.DataSource = systems.OrderBy(p => p.Name).ToList();
            cmbSystem.DisplayMember = "Name";

            lblErrorPrumer.Visible = false;
            lblErrorVzdalenost.Visible = false;
            this.HelpButtonClicked += AnnotationForm_HelpButtonClicked;
        }

        private void AnnotationForm_HelpButtonClicked(object sender, System.ComponentModel.CancelEventArgs e)
        {
            // The fragment opens the help page at the section for this dialog.
            Process.Start(WelneVia.Application.HelpURL + @"#DescribeDuct");
            // The page is the help, so the form does not also enter its question-mark mode.
            e.Cancel = true;
        }

        private void cmbSystem_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The symbol list holds every family symbol in the document, whatever system is
            // chosen. It is rebuilt each time the system selection changes.
            ElementClassFilter symbolFilter = new ElementClassFilter(typeof(FamilySymbol));
            FilteredElementCollector symbolCollector = new FilteredElementCollector(document);

            List<Element> symbols = symbolCollector.WherePasses(symbolFilter).ToList();

            cmbSymbols.DataSource = symbols.OrderBy(p => p.Name).ToList(); 
            cmbSymbols.DisplayMember = "Name";
        }

        private bool validateGrid()
        {
            return false;
        }

        private void btnCreate_Click(object sender, EventArgs e)
        {
            // d only checks that the text parses, and for the spacing that it is above zero (the
            // marks are counted by dividing by it). The values are parsed again inside
            // createAnnotation, so both checks must stay in step with those later parses. The
            // diameter is checked only when drainage arcs are requested.
            double d = 0;
            if (cbKanalizace.Checked)
            {
                if (!double.TryParse(txtPrumer.Text, out d))
                {
                    lblErrorPrumer.Visible = true;
                    return;
                }
                else
                {
                    lblErrorPrumer.Visible = false;
                }
            }
            

            if (!double.TryParse(txtVzdalenost.Text, out d) || d <= 0)
            {
                lblErrorVzdalenost.Visible = true;
                return;
            } else
            {
                lblErrorVzdalenost.Visible = false;
            }

            if (cmbSystem.SelectedItem == null || cmbSymbols.SelectedValue == null) return;

            MEPSystem systemSelected;

            systemSelected = cmbSystem.SelectedItem as MEPSystem;

            ElementClassFilter ductFilter = new ElementClassFilter(typeof(MEPCurve));

            FilteredElementCollector collector = new FilteredElementCollector(document, view.Id);



            List<MEPCurve> toolDucts = collector.WherePasses(ductFilter).OfType<MEPCurve>().Where(p => p.MEPSystem != null).ToList();
            // Runs are matched to the system by integer id value. Runs with no system are dropped
            // first, so the comparison never reads a null MEPSystem.
            List<MEPCurve> ducts = toolDucts.Where(p => p.MEPSystem.Id.IntegerValue == systemSelected.Id.IntegerValue).ToList();


            // Every model change below, including deleting old marks, creating a sketch plane and
            // placing marks, happens inside this one transaction. createAnnotation catches its own
            // errors, so the commit is reached even when single marks fail; any other exception
            // leaves through the using, which rolls the transaction back.
            using Transaction trans = new Transaction(document, "Izolace");
            trans.Start();

            // Old marks of this system in the view are removed first, so pressing the button again
            // replaces the marks instead of adding a second set.
            DeleteSystemAnnotation(( cmbSystem.SelectedItem as MEPSystem).Id);

            IDS.Clear();
            foreach (MEPCurve mep in ducts)
            {
                createAnnotation(mep.Id, (cmbSymbols.SelectedValue as Element).Id, null);
            }
            trans.Commit();


            
        }

        /// <summary>
        /// Deletes every family instance and curve element in the view whose stored id, read by
        /// RWData, equals the system id. Only elements tagged by StoreElementIDtoElement match, so
        /// other elements in the view are left alone. Must run inside an open transaction.
        /// </summary>
        public void DeleteSystemAnnotation(ElementId systemID)
        {
            ElementClassFilter familyInstanceFilter = new ElementClassFilter(typeof(FamilyInstance));
            ElementClassFilter detailFilter = new ElementClassFilter(typeof(CurveElement));
            
            LogicalOrFilter orfl = new LogicalOrFilter(familyInstanceFilter, detailFilter);

            FilteredElementCollector collector = new FilteredElementCollector(document, view.Id);
            List<Element> annotations = collector.WherePasses(orfl).ToElements().ToList();

            List<ElementId> idstodelete = new List<ElementId>();

            foreach (Element e in annotations)
            {
                ElementId idf = RWData.ReadElementIDfromElement(e);
                // Elements without a stored id return null and are skipped.
                if (idf != null)
                {
                    if (idf.IntegerValue == systemID.IntegerValue)
                        idstodelete.Add(e.Id);
                }
            }

            document.Delete(idstodelete);

        }

        /// <summary>
        /// Places the marks for one run in the current view. Every created element is tagged with
        /// the run's system id, which lets DeleteSystemAnnotation find it later. The row argument
        /// is not used here.
        /// </summary>
        private void createAnnotation(ElementId elID, ElementId annotationSymbolID, DataGridViewRow r)
        {
            MEPCurve ductPipe = document.GetElement(elID) as MEPCurve;
            Autodesk.Revit.DB.Curve curve = (ductPipe.Location as LocationCurve).Curve;

            // A section view may have no sketch plane yet; the one made for it below has the view
            // direction as its normal, so that normal is used until then.
            XYZ normal = view.SketchPlane != null ? view.SketchPlane.GetPlane().Normal : view.ViewDirection;
            XYZ p1 = ProjectPointOntoPlane(curve.GetEndPoint(0), normal);
            XYZ p2 = ProjectPointOntoPlane(curve.GetEndPoint(1), normal);


            Options options = new Options();
            options.View = view;
            GeometryElement geometryElement =  ductPipe.get_Geometry(options);

            // The curve from the view geometry replaces the location curve when one is present.
            // Only that curve is tested for HermiteSpline below, while p1 and p2 still come from
            // the location curve. If several curves are returned, the last one wins.
            foreach (GeometryObject obj in geometryElement)
            {
                if (obj is Autodesk.Revit.DB.Curve)
                {
                    curve = obj as Autodesk.Revit.DB.Curve;
                }
            }

            // Section views and all other views follow the same steps. Both compare projected
            // connector origins. Section views use sl across the run, other views use unit.
            if (view.ViewType == ViewType.Section)
            {
                // A section view may have no sketch plane. One is created on the view's plane so
                // that projection and detail curves have a plane to use. This changes the model,
                // so it needs the transaction opened by the caller.
                if (view.SketchPlane == null)
                {
                    Plane pln = new Plane(view.ViewDirection, view.Origin);
                    SketchPlane sk = SketchPlane.Create(document, pln);
                    view.SketchPlane = sk;
                }


                XYZ pnt1 = ProjectPointOntoPlane(p1, view.SketchPlane.GetPlane().Normal);
                XYZ pnt2 = ProjectPointOntoPlane(p2, view.SketchPlane.GetPlane().Normal);

                Autodesk.Revit.DB.Curve crv = null;                
                try
                {
                    crv = Autodesk.Revit.DB.Line.CreateBound(pnt1, pnt2);
                }
                catch (Exception ee)
                {
                    TaskDialog.Show("wr", ee.Message);
                    return;
                }


                Line line = crv as Line;

                XYZ d = line.Direction;
                XYZ n = view.SketchPlane.GetPlane().Normal;

                // A × B = [(Aydz – Azdy), (Azdx – Axdz), (Axdy – Aydx)]

                double x = (d.Y * n.Z) - (d.Z * n.Y);
                double y = (d.Z * n.X) - (d.X * n.Z);
                double z = (d.X * n.Y) - (d.Y * n.X);

                XYZ sl = new XYZ(x, y, z);

                try
                {
                    Autodesk.Revit.DB.Curve pLineRight = Line.CreateBound(pnt1, pnt1.Add(sl.Multiply(5)));
                }
                catch (Exception ee)
                {
                    TaskDialog.Show("wf", ee.Message);
                }


                Connector startCon = null;
                Connector endCon = null;

                // Connector origins are projected the same way as p1 and p2 before comparing, so
                // they match even when the run lies off the plane through the origin.
                foreach (Connector con in ductPipe.ConnectorManager.Connectors)
                {
                    XYZ pcon = ProjectPointOntoPlane(con.Origin, view.SketchPlane.GetPlane().Normal);

                    if (pcon.IsAlmostEqualTo(p1))
                    {
                        startCon = con;
                    }
                    if (pcon.IsAlmostEqualTo(p2))
                    {
                        endCon = con;
                    }
                }

                // Marks start at the end whose connector has flow In, and step in the flow
                // direction. Otherwise they start at p2 and step back toward p1.
                XYZ ps = p2;
                XYZ pDir = line.Direction.Negate();

                if (startCon.Direction == FlowDirectionType.In)
                {
                    ps = p1;
                    pDir = line.Direction;
                }

                

                FamilySymbol pSym = document.GetElement(annotationSymbolID) as FamilySymbol;

                double outer = 0;
                double rdz = 0;

                // Number of marks along a straight run, with the first at the start and the rest
                // every spacing. A 2.5 ft run at a 1 ft spacing gives ceil(2.5) = 3 marks, at 0, 1
                // and 2 ft. The spacing is typed in the dialog unit and converted with
                // Utils.getFeet.
                double count = Math.Ceiling(line.Length / Utils.getFeet(double.Parse(txtVzdalenost.Text)));
                
                if (cbKanalizace.Checked)
                {
                    outer = double.Parse(txtPrumer.Text);
                    // rdz is the arc radius in feet, half the entered diameter.
                    rdz = Utils.getFeet(outer) / 2;
                }
                
                if (curve is HermiteSpline)
                {
                    HermiteSpline hs = curve as HermiteSpline;
                    XYZ prev = null;
                    bool pos = true;
                    int first = 0;
                    double sc = Utils.getFeet(double.Parse(txtVzdalenost.Text));
                    double carry = 0;
                    foreach (XYZ point in hs.Tessellate())
                    {
                        XYZ p3 = ProjectPointOntoPlane(point, view.SketchPlane.GetPlane().Normal);

                        if (prev != null)
                        {
                            try 
                            {
                                Line l2 = Line.CreateBound(prev, p3);
                                d = l2.Direction;

                                n = view.SketchPlane.GetPlane().Normal;
                                pDir = d;
                                x = (d.Y * n.Z) - (d.Z * n.Y);
                                y = (d.Z * n.X) - (d.X * n.Z);
                                z = (d.X * n.Y) - (d.Y * n.X);

                                sl = new XYZ(x, y, z);

                                // The first mark on this segment lies at (sc - carry) from prev,
                                // where carry is the distance left over from earlier segments, and
                                // further marks follow every sc. With sc = 1, carry = 0.3 and a
                                // segment of 2.0: cc = (2.0 - 0.7) / 1 = 1.3, so count = 2. If the
                                // segment is shorter than the remaining gap, cc is negative and
                                // count is zero or below, so no mark is placed.
                                double cc = (l2.Length - (sc - carry))/sc;
                                count = Math.Ceiling(cc);

                                XYZ curpos = null;
                                // The very first segment of the spline gets one mark at its start
                                // point when no mark falls inside it. This keeps even a very short
                                // spline from ending up unmarked.
                                if (first == 0 && count == 0)
                                {
                                    if (cbKanalizace.Checked)
                                    {
                                        // The drainage mark is an arc through three points. Two of
                                        // them are rdz to each side of the centre, across the run.
                                        // The third is rdz ahead along the run (or behind it when
                                        // pos is false). Together they give a half circle whose
                                        // diameter is the entered diameter, opening back along the
                                        // run.
                                        XYZ stred = prev;
                                        XYZ first1 = stred.Add(sl.Multiply(rdz));
                                        XYZ first2 = stred.Add(sl.Negate().Multiply(rdz));
                                        XYZ first3 = null;
                                        if (pos)
                                        {
                                            first3 = stred.Add(pDir.Multiply(rdz));
                                        }
                                        else
                                        {
                                            first3 = stred.Add(pDir.Negate().Multiply(rdz));
                                        }

                                        Autodesk.Revit.DB.Curve firstCurve = Arc.Create(first1, first2, first3);

                                        DetailCurve detail3 = document.Create.NewDetailCurve(view, firstCurve);
                                        RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, detail3);
                                    } else
                                    {
                                        FamilyInstance fInst = document.Create.NewFamilyInstance(prev, pSym, view);
                                        RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, fInst);
                                    }
                                    
                                }

                                for (int i = 0; i < count; i++)
                                {
                                    curpos = prev.Add(pDir.Multiply(i * sc));
                                    // When a distance is carried over, the first mark moves back
                                    // to (sc - carry) along the segment. prev is then moved to
                                    // that mark, so later marks are measured from it, not from the
                                    // segment start.
                                    if (carry != 0)
                                    {
                                        curpos = prev.Add(pDir.Multiply(sc - carry));
                                        prev = curpos;
                                        carry = 0;
                                    }

                                    if (cbKanalizace.Checked)
                                    {
                                        XYZ stred = curpos;
                                        XYZ first1 = stred.Add(sl.Multiply(rdz));
                                        XYZ first2 = stred.Add(sl.Negate().Multiply(rdz));
                                        XYZ first3 = null;
                                        if (pos)
                                        {
                                            first3 = stred.Add(pDir.Multiply(rdz));
                                        }
                                        else
                                        {
                                            first3 = stred.Add(pDir.Negate().Multiply(rdz));
                                        }

                                        Autodesk.Revit.DB.Curve firstCurve = Arc.Create(first1, first2, first3);

                                        DetailCurve detail3 = document.Create.NewDetailCurve(view, firstCurve);
                                        RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, detail3);
                                    } else
                                    {
                                        FamilyInstance fInst = document.Create.NewFamilyInstance(curpos, pSym, view);
                                        RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, fInst);
                                    }
                                    
                                }

                                // The leftover distance up to the tessellated end point is added
                                // to carry for the next segment. If no mark was placed, the whole
                                // segment length is carried. Like the marks, carry is measured on
                                // the projected points.
                                if ( curpos != null )
                                {
                                    carry = carry + curpos.DistanceTo(p3);
                                } else
                                {
                                    carry = carry + l2.Length;
                                }
                                first++;
                            }
                            catch (Exception ee)
                            {
                                TaskDialog.Show("wr", ee.Message);
                            }
                        }
                        else
                        {
                            // pos records whether the tessellation starts at the flow start ps. It
                            // picks which way the drainage arcs bulge, so that they face the flow
                            // when the spline runs backwards.
                            if (p3.IsAlmostEqualTo(ps))
                            {
                                pos = true;
                            }
                            else
                            {
                                pos = false;
                            }
                        }

                        prev = p3;
                    }
                }
                else
                {
                    for (int i = 0; i < count; i++)
                    {
                        XYZ pos = ps.Add(pDir.Multiply(i * Utils.getFeet(double.Parse(txtVzdalenost.Text))));

                        if (cbKanalizace.Checked)
                        {
                          
                            try
                            {
                                XYZ first1 = pos.Add(sl.Multiply(rdz));
                                XYZ first2 = pos.Add(sl.Negate().Multiply(rdz));
                                XYZ first3 = pos.Add(pDir.Multiply(rdz));

                                Autodesk.Revit.DB.Curve firstCurve = Arc.Create(first1, first2, first3);

                                DetailCurve detail3 = document.Create.NewDetailCurve(view, firstCurve);
                                RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, detail3);
                            }
                            catch (Exception ee)
                            {
                                TaskDialog.Show("wr", ee.Message);
                            }
                        } else
                        {
                            FamilyInstance fInst = document.Create.NewFamilyInstance(pos, pSym, view);
                            RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, fInst);
                        }
                        
                    }
                }
            }
            else
            {
                try
                {
                    Autodesk.Revit.DB.Line crv = Autodesk.Revit.DB.Line.CreateBound(p1, p2);
                    Connector startCon = null;
                    Connector endCon = null;

                    foreach (Connector con in ductPipe.ConnectorManager.Connectors)
                    {
                        // Connector origins are projected the same way as p1 and p2 before
                        // comparing, so they match even when the run lies off the view plane.
                        XYZ pcon = ProjectPointOntoPlane(con.Origin, view.SketchPlane.GetPlane().Normal);

                        if (pcon.IsAlmostEqualTo(p1))
                        {
                            startCon = con;
                        }
                        if (pcon.IsAlmostEqualTo(p2))
                        {
                            endCon = con;
                        }
                    }

                    XYZ ps = p2;
                    XYZ pDir = crv.Direction.Negate();

                    if (startCon.Direction == FlowDirectionType.In)
                    {
                        ps = p1;
                        pDir = crv.Direction;
                    }


                    Line line = crv as Line;
                    XYZ d = pDir;

                    XYZ n = view.SketchPlane.GetPlane().Normal;

                    // A × B = [(Aydz – Azdy), (Azdx – Axdz), (Axdy – Aydx)]

                    double x = (d.Y * n.Z) - (d.Z * n.Y);
                    double y = (d.Z * n.X) - (d.X * n.Z);
                    double z = (d.X * n.Y) - (d.Y * n.X);

                    XYZ sl = new XYZ(x, y, z);

                    double count = Math.Ceiling(line.Length / Utils.getFeet(double.Parse(txtVzdalenost.Text)));

                    FamilySymbol pSym = document.GetElement(annotationSymbolID) as FamilySymbol;

                    XYZ unit = sl;

                    double outer = 0;
                    double rdz = 0;

                    if (cbKanalizace.Checked)
                    {
                        outer = double.Parse(txtPrumer.Text);
                        rdz = Utils.getFeet(outer) / 2;
                    }
                    
                    if (curve is HermiteSpline)
                    {
                        HermiteSpline hs = curve as HermiteSpline;
                        XYZ prev = null;
                        bool pos = true;
                        int first = 0;
                        double sc = Utils.getFeet(double.Parse(txtVzdalenost.Text));
                        double carry = 0;
                        foreach (XYZ point in hs.Tessellate())
                        {
                            XYZ p3 = ProjectPointOntoPlane(point, view.SketchPlane.GetPlane().Normal);

                            if (prev != null)
                            {
                                try
                                {

                                    
                                    Line l2 = Line.CreateBound(prev, p3);

                                    d = l2.Direction;

                                    n = view.SketchPlane.GetPlane().Normal;
                                    pDir = d;
                                    x = (d.Y * n.Z) - (d.Z * n.Y);
                                    y = (d.Z * n.X) - (d.X * n.Z);
                                    z = (d.X * n.Y) - (d.Y * n.X);

                                    sl = new XYZ(x, y, z);

                                    pDir = l2.Direction;
                                    // For the spline in plan, the arc chord uses unit, which is
                                    // pDir turned a quarter turn in XY with Z kept. For example,
                                    // (1,0,0) becomes (0,-1,0). Here this replaces sl as the
                                    // direction across the run.
                                    unit = new XYZ(pDir.Y, -pDir.X, pDir.Z);

                                    double cc = (l2.Length - (sc - carry)) / sc;
                                    count = Math.Ceiling(cc);

                                    XYZ curpos = null;
                                    if (first == 0 && count == 0)
                                    {
                                        if (cbKanalizace.Checked)
                                        {
                                            XYZ stred = prev;
                                            XYZ first1 = stred.Add(unit.Multiply(rdz));
                                            XYZ first2 = stred.Add(unit.Negate().Multiply(rdz));
                                            XYZ first3 = null;
                                            if (pos)
                                            {
                                                first3 = stred.Add(pDir.Multiply(rdz));
                                            }
                                            else
                                            {
                                                first3 = stred.Add(pDir.Negate().Multiply(rdz));
                                            }

                                            Autodesk.Revit.DB.Curve firstCurve = Arc.Create(first1, first2, first3);

                                            DetailCurve detail3 = document.Create.NewDetailCurve(view, firstCurve);
                                            RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, detail3);
                                        } else
                                        {
                                            FamilyInstance fInst = document.Create.NewFamilyInstance(prev, pSym, view);
                                            RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, fInst);
                                        }
                                        
                                    }

                                    for (int i = 0; i < count; i++)
                                    {
                                        curpos = prev.Add(pDir.Multiply(i * sc));
                                        if (carry != 0)
                                        {
                                            curpos = prev.Add(pDir.Multiply(sc - carry));
                                            prev = curpos;
                                            carry = 0;
                                        }

                                        if (cbKanalizace.Checked)
                                        {
                                            XYZ stred = curpos;
                                            XYZ first1 = stred.Add(unit.Multiply(rdz));
                                            XYZ first2 = stred.Add(unit.Negate().Multiply(rdz));
                                            XYZ first3 = null;
                                            if (pos)
                                            {
                                                first3 = stred.Add(pDir.Multiply(rdz));
                                            }
                                            else
                                            {
                                                first3 = stred.Add(pDir.Negate().Multiply(rdz));
                                            }

                                            Autodesk.Revit.DB.Curve firstCurve = Arc.Create(first1, first2, first3);

                                            DetailCurve detail3 = document.Create.NewDetailCurve(view, firstCurve);
                                            RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, detail3);
                                        }
                                        else
                                        {
                                            FamilyInstance fInst = document.Create.NewFamilyInstance(curpos, pSym, view);
                                            RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, fInst);
                                        }

                                    }

                                    if (curpos != null)
                                    {
                                        carry = carry + curpos.DistanceTo(p3);
                                    } else
                                    {
                                        carry = carry + l2.Length;
                                    }
                                   

                                    first++;
                                }
                                catch (Exception ee)
                                {
                                    TaskDialog.Show("wr", ee.Message);
                                }
                            }
                            else
                            {
                                if (p3.IsAlmostEqualTo(ps))
                                {
                                    pos = true;
                                }
                                else
                                {
                                    pos = false;
                                }
                            }

                            prev = p3;
                        }
                    }
                    else
                    {
                        for (int i = 0; i < count; i++)
                        {
                            XYZ pos = ps.Add(pDir.Multiply(i * Utils.getFeet(double.Parse(txtVzdalenost.Text))));

                            if (cbKanalizace.Checked)
                            {
                              
                                
                                XYZ stred = pos;
                                XYZ first1 = stred.Add(unit.Multiply(rdz));
                                XYZ first2 = stred.Add(unit.Negate().Multiply(rdz));
                                XYZ first3 = stred.Add(pDir.Multiply(rdz));

                                Autodesk.Revit.DB.Curve firstCurve = Arc.Create(first1, first2, first3);

                                DetailCurve detail3 = document.Create.NewDetailCurve(view, firstCurve);
                                RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, detail3);
                            }
                            else
                            {
                                FamilyInstance fInst = document.Create.NewFamilyInstance(pos, pSym, view);
                                RWData.StoreElementIDtoElement(ductPipe.MEPSystem.Id, fInst);
                            }
                        }
                    }
                }
                catch (Exception ee)
                {
                    TaskDialog.Show("wr", ee.Message);
                }            
            }



               
        }

        /// <summary>
        /// Projects a point onto the plane through the origin with the given normal, by removing
        /// the point's component along that normal. Each coordinate is scaled by the squared length
        /// of the normal, so the result is a true projection only for a unit normal. With normal
        /// (0,0,1) and point (3,4,5) the result is (3,4,0), which drops the height along the view
        /// normal.
        /// </summary>
        private XYZ ProjectPointOntoPlane(XYZ point, XYZ planeNormal)
        {
            // A = Normal x,y,z

            //{((A_y^2 + A_z^2)x_0 − A_x A_y y_0 − A_x A_z z_0) / (A_x^2 + A_y^2 + A_z^2), (−(A_y A_x) x_0 + (A_x^2 + A_z^2) y_0 − A_y A_z z_0) / (A_x^2 + A_y^2 + A_z^2), (−(A_z A_x) x_0 − A_z A_y y_0 + (A_x^2 + A_y^2) z_0) / (A_x^2 + A_y^2 + A_z^2)}

            double a = planeNormal.X;
            double b = planeNormal.Y;
            double c = planeNormal.Z;

            double x = (b * b + c * c) * point.X - a * b * point.Y - a * c * point.Z;
            double y = -(b * a) * point.X + (a * a + c * c) * point.Y - b * c * point.Z;
            double z = -(c * a) * point.X - c * b * point.Y + (a * a + b * b) * point.Z;


            return new Autodesk.Revit.DB.XYZ(x, y, z);
        }

        /// <summary>
        /// Returns a normal to the curve's plane. With only two tessellated points, it crosses the
        /// chord with Z, or with Y when the chord is nearly vertical. Otherwise it uses the first
        /// inner point that is not in line with the chord. If all points lie in line, null is
        /// returned.
        /// </summary>
        private Autodesk.Revit.DB.XYZ GetCurveNormal(Autodesk.Revit.DB.Curve curve)
        {
            // Elbow curves usually are not planar, hence we shall
            // determine the normal from the first point where we can
            // generate a valid normal.

            IList<XYZ> pts = curve.Tessellate();
            int n = pts.Count;
            XYZ p = pts[0];
            XYZ q = pts[n - 1];
            XYZ a = q - p;
            XYZ b;
            XYZ normal = null;

            if (2 == n)
            {
                double d = Math.Abs(a.X) + Math.Abs(a.Y);
                // A chord with almost no XY extent is close to the Z axis, so crossing it with Z
                // would give a near-zero vector.
                b = d > Util.TolPointOnPlane ? XYZ.BasisZ : XYZ.BasisY;

                normal = a.CrossProduct(b).Normalize();
            }
            else
            {
                int i = 0;
                while (++i < n - 1)
                {
                    b = pts[i] - p;
                    normal = a.CrossProduct(b);
                    if (!normal.IsZeroLength())
                    {
                        normal = normal.Normalize();
                        break;
                    }
                }
            }

            return normal;
        }

        private void dataGridView1_SelectionChanged(object sender, EventArgs e)
        {

        }

        private void btnSave_Click(object sender, EventArgs e)
        {
        }

        private void btnLoad_Click(object sender, EventArgs e)
        {
           
        }

        private void rbtnElements_CheckedChanged(object sender, EventArgs e)
        {
            // Re-runs the symbol list refresh; both arguments are null because the handler reads
            // neither.
            cmbSystem_SelectedIndexChanged(null, null);
        }

        private void rbtnTypes_CheckedChanged(object sender, EventArgs e)
        {
            cmbSystem_SelectedIndexChanged(null, null);
        }

        private void button1_Click(object sender, EventArgs e)
        {
            // Without a selected system there is nothing to delete.
            if (cmbSystem.SelectedItem == null) return;


            Transaction trans = new Transaction(document, "Izolace");
            trans.Start();
            MEPSystem systemSelected;
            systemSelected = cmbSystem.SelectedItem as MEPSystem;
        
            // Deleting requires an open transaction, so the call sits between Start and Commit.
            DeleteSystemAnnotation(systemSelected.Id);
            trans.Commit();
        }
    }
}
