/*
 * Dimensions a run of walls the user picks in the active view. Execute collects the walls, lets
 * the user pick a point in the view and then opens the Setup dialog. The dialog's onSet event runs
 * f_onSet, which builds every dimension and tag inside one transaction. The picked walls
 * (refWalls) and the picked point (pb1) are instance fields, so f_onSet only works after Execute
 * has filled them. f_onSet lays one dimension line through the point and projects each wall
 * reference onto it. Depending on the dialog's check boxes, it creates up to three stacked
 * dimensions, plus height tags for windows and doors.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;
using WindowHandle = PlochaMistnosti.WindowHandle;

namespace Dimension
{
    /// <summary>
    /// Dimension walls
    /// </summary>
    [Autodesk.Revit.Attributes.Transaction(Autodesk.Revit.Attributes.TransactionMode.Manual)]
    [Autodesk.Revit.Attributes.Regeneration(Autodesk.Revit.Attributes.RegenerationOption.Manual)]
    public class DimensionWalls : Autodesk.Revit.UI.IExternalCommand
    {

        /// <summary>
        /// Owner window for the Setup dialog. It is static, so it is built once from the process
        /// main window and reused by later runs of the command.
        /// </summary>
        private static WindowHandle _hWndRevit = null;

        private const double precision = 0.0000001;

        private Autodesk.Revit.DB.Wall firstWall = null;
        private Autodesk.Revit.DB.Wall lastWall = null;
        private List<Wall> joinedWall = null;
        /// <summary>
        /// Holds the first picked wall, then is replaced by the full multi-pick result; f_onSet
        /// dimensions every wall in it.
        /// </summary>
        private List<Reference> refWalls = new List<Reference>();
        public Autodesk.Revit.UI.UIApplication uiApp;
        public Autodesk.Revit.UI.UIDocument uiDoc;
        public Autodesk.Revit.DB.Document document;
        public Autodesk.Revit.DB.View view;
        /// <summary>
        /// The point picked on the temporary work plane; the dimension line passes through it. It
        /// stays at the origin if Execute finds no face on the first wall.
        /// </summary>
        private Autodesk.Revit.DB.XYZ pb1 = new Autodesk.Revit.DB.XYZ();
        private Wall mainWall;

        /// <summary>
        /// Each failed or cancelled pick returns Failed with a localized message. The dimensions
        /// themselves are created only in f_onSet, while the Setup dialog is open.
        /// </summary>
        public Autodesk.Revit.UI.Result Execute(Autodesk.Revit.UI.ExternalCommandData commandData, ref string message, Autodesk.Revit.DB.ElementSet elements)
        {

            this.uiApp = commandData.Application;
            this.uiDoc = this.uiApp.ActiveUIDocument;
            this.document = this.uiDoc.Document;
            this.view = this.document.ActiveView;

            Reference r1 = null;
            try
            {
                // PickObject throws when the user cancels, so the catch turns Escape into a failed
                // command.
                r1 = this.uiDoc.Selection.PickObject(ObjectType.Element, new SelectionFilter(), WelneVia.Application.LocalizationManager.GetString("Koty Zdi Msg1", WelneVia.Application.currentCulture));
            }
            catch
            {
                message = WelneVia.Application.LocalizationManager.GetString("Koty Zdi Zeď nebyla vybrána", WelneVia.Application.currentCulture);
                return Result.Failed;
            }

            Wall wall1 = this.document.GetElement(r1) as Wall;
            this.mainWall = wall1;
            // Assumes the main wall's location curve is a straight Line; its direction configures
            // the filter for the second pick.
            Autodesk.Revit.DB.XYZ c1Direction = ((wall1.Location as Autodesk.Revit.DB.LocationCurve).Curve as Autodesk.Revit.DB.Line).Direction;

            // The first wall is passed to PickObjects as the preselection, so it starts selected
            // and the user extends the set around it.
            refWalls.Add(r1);

            try
            {
                // The returned list replaces refWalls, so it holds whatever remains selected when
                // the user finishes, including or excluding the first wall.
                refWalls = this.uiDoc.Selection.PickObjects(ObjectType.Element,    new SelectionFilterWalls(c1Direction), WelneVia.Application.LocalizationManager.GetString("Koty Zdi Msg2", WelneVia.Application.currentCulture), refWalls).ToList();
            }
            catch
            {
                message = WelneVia.Application.LocalizationManager.GetString("Koty Zdi Zeď nebyla vybrána", WelneVia.Application.currentCulture);
                return Result.Failed;
            }

            // An empty selection gives the same failure message as a cancelled pick.
            if (refWalls.Count == 0)
            {
                message = WelneVia.Application.LocalizationManager.GetString("Koty Zdi Zeď nebyla vybrána", WelneVia.Application.currentCulture);
                return Result.Failed;
            }


            Autodesk.Revit.DB.Face f1 = null;
            // Geometry is read with ComputeReferences on and in the active view. Only the first
            // face of the first solid is looked for; it serves only to decide whether a point is
            // picked at all.
            Wall w1 = this.document.GetElement(refWalls.First()) as Wall;
            Options opt = document.Application.Create.NewGeometryOptions();
            opt.ComputeReferences = true;
            opt.View = view;
            GeometryElement gelem1 = w1.get_Geometry(opt);

            // Both breaks stop after the first geometry object and its first face, so at most one
            // face is examined.
            foreach (GeometryObject gobj in gelem1)
            {
                Solid gsol = gobj as Solid;

                foreach (Autodesk.Revit.DB.Face face in gsol.Faces)
                {
                    f1 = face;
                    break;
                }
                break;
            }

            if (f1 != null)
            {
                // Start a transaction to modify the doc and temporarily set a work plane.
                Transaction newPlaneTx = new Transaction(document);

                // PickPoint needs an active work plane in the view. The transaction lets the code
                // create one if needed, and every path below rolls it back so the model is not
                // left changed.
                newPlaneTx.Start("Temporarily set work plane to pick point in 3D");
                try
                {
                    this.uiDoc.ActiveView.ShowActiveWorkPlane();
                }
                catch
                {
                    // If the view has no usable work plane, a sketch plane is built through the
                    // view origin with the view direction as its normal and assigned to the view.
                    // If that also fails, the command aborts.
                    try
                    {
                        Plane plane = new Plane(this.uiDoc.Document.ActiveView.ViewDirection, this.uiDoc.Document.ActiveView.Origin);
                        SketchPlane testPlane = SketchPlane.Create(document, plane);
                        this.uiDoc.Document.ActiveView.SketchPlane = testPlane;
                        this.uiDoc.Document.ActiveView.ShowActiveWorkPlane();
                    }
                    catch
                    {
                        newPlaneTx.RollBack();
                        return Result.Failed;
                    }
                }

                try
                {
                    // The point is read while the temporary plane is active; pb1 keeps its value
                    // after the rollback.
                    this.pb1 = this.uiDoc.Selection.PickPoint(WelneVia.Application.LocalizationManager.GetString("Koty Zdi Msg3", WelneVia.Application.currentCulture));
                }
                catch
                {
                    // The pick was cancelled, e.g. with Escape.
                    newPlaneTx.RollBack();
                    return Result.Failed;
                }

                // Rollback undoes the temporary sketch plane. Nothing from the pick step stays in
                // the document.
                newPlaneTx.RollBack();
            }


            // The process main window handle is taken only when no handle is cached yet.
            if (null == _hWndRevit)
            {
                System.Diagnostics.Process p = System.Diagnostics.Process.GetCurrentProcess();
                IntPtr h = p.MainWindowHandle;
                _hWndRevit = new WindowHandle(h);
            }

            // The dialog is modal. All dimensioning happens in f_onSet when the dialog raises
            // onSet, and Succeeded is returned once the dialog closes whether or not onSet fired.
            Setup f = new Setup();
            f.onSet += new EventHandler(f_onSet);
            f.ShowDialog(_hWndRevit);

            return Autodesk.Revit.UI.Result.Succeeded;
        }



        /// <summary>
        /// Reads the Setup check boxes and text boxes, so it must run before the dialog is
        /// disposed. Lengths typed in the dialog are millimetres and are divided by 304.8 to get
        /// feet.
        /// </summary>
        private void f_onSet(object sender, EventArgs e)
        {
            Setup f = sender as Setup;
            f.Close();

            // The base references feed the overall dimension, cross1 the openings dimension and
            // cross2 the walls dimension. The dictionaries map each window or door instance to the
            // point used for its tag.
            ReferenceArray base1Reference = new ReferenceArray();
            ReferenceArray cross1Reference = new ReferenceArray();
            ReferenceArray cross2Reference = new ReferenceArray();
            Dictionary<FamilyInstance, XYZ> fiDoor1Reference = new Dictionary<FamilyInstance, XYZ>();
            Dictionary<FamilyInstance, XYZ> fiWindow1Reference = new Dictionary<FamilyInstance, XYZ>();

            // Placeholder lines. They are passed by ref to getWallRef, and the code below reads
            // wall1Line as the wall line and YaxisDirection as the direction across the walls.
            Autodesk.Revit.DB.Line wall1Line = Autodesk.Revit.DB.Line.CreateBound(new Autodesk.Revit.DB.XYZ(), new Autodesk.Revit.DB.XYZ(5, 0, 0));
            Autodesk.Revit.DB.XYZ YaxisDirection = null;
            int refCount = 0;
            Autodesk.Revit.DB.Line topdimShift = Autodesk.Revit.DB.Line.CreateBound(new Autodesk.Revit.DB.XYZ(), new Autodesk.Revit.DB.XYZ(5, 0, 0));

            // Every picked wall adds its references to the same shared arrays and dictionaries, so
            // one dimension line can cover the whole run.
            foreach (Autodesk.Revit.DB.Reference r in refWalls)
            {
                Wall wall = this.document.GetElement(r) as Wall;
                DimensionWall.getWallRef(wall, this.pb1, ref base1Reference, ref cross1Reference, ref cross2Reference, ref fiWindow1Reference, ref fiDoor1Reference, ref YaxisDirection, ref wall1Line, document);

                // Only the line from the first wall is kept; its direction sets the direction of
                // the dimension line.
                if (refCount == 0)
                    topdimShift = wall1Line;

                ++refCount;
            }

            Autodesk.Revit.DB.Transaction dimensionTx = new Autodesk.Revit.DB.Transaction(document);
            dimensionTx.Start("kota");


            
            // Lays a line through the picked point, running 10000 ft each way along the first
            // wall's direction. It is long enough that every projected reference falls on it.
            Autodesk.Revit.DB.XYZ start = pb1.Subtract(topdimShift.Direction.Multiply(10000));
            Autodesk.Revit.DB.XYZ end = pb1.Add(topdimShift.Direction.Multiply(10000));

            topdimShift = Autodesk.Revit.DB.Line.CreateBound(start, end);

            // With the offset option, the line is moved to the wall line's start point at pb1's
            // height, shifted across the walls by the typed distance. It is then spread from 10000
            // ft before that point to 10000 ft after it. For example, 300 mm gives a shift of 300
            // / 304.8 ≈ 0.98 ft.
            if (f.cbOdsazeni.Checked)
            {
                start = new Autodesk.Revit.DB.XYZ(wall1Line.GetEndPoint(0).X, wall1Line.GetEndPoint(0).Y, pb1.Z);
                start = start.Add(YaxisDirection.Multiply(double.Parse(f.txtVzdalenost.Text) / 304.8));
                start = start.Subtract(topdimShift.Direction.Multiply(10000));
                // start now lies 10000 ft before the offset point. The overall dimension below
                // measures distances from this start.
                end = start.Add(topdimShift.Direction.Multiply(20000));
                topdimShift = Autodesk.Revit.DB.Line.CreateBound(start, end);
            }


            // Each reference point is projected onto the dimension line by crossing it with a line
            // along YaxisDirection. Points that are almost equal to one already stored are
            // dropped, so coincident faces give one reference.
            Dictionary<XYZ, Reference> xyzRef = new Dictionary<XYZ, Reference>();
            foreach (Autodesk.Revit.DB.Reference rf in base1Reference)
            {
                Autodesk.Revit.DB.Line crossline1 = Autodesk.Revit.DB.Line.CreateBound(rf.GlobalPoint.Subtract(YaxisDirection.Multiply(10000)), rf.GlobalPoint.Add(YaxisDirection.Multiply(10000)));
                Autodesk.Revit.DB.XYZ intersect1 = this.GetIntersection(topdimShift, crossline1);
                // A reference whose cross line misses the dimension line gets no intersection and
                // is skipped.
                if (intersect1 != null)
                    if (xyzRef.Where(p => p.Key.IsAlmostEqualTo(intersect1)).ToList().Count == 0)
                    {
                        xyzRef.Add(intersect1, rf);
                    }
            }

            Autodesk.Revit.DB.ReferenceArray arrayrfref = new Autodesk.Revit.DB.ReferenceArray();
            // The overall dimension uses only the projected references nearest to and farthest
            // from start. For example, points at 10002 ft and 10014 ft from start give one
            // dimension 12 ft long.
            if (xyzRef.Count > 0)
            {
                arrayrfref.Append(xyzRef.OrderBy(p => p.Key.DistanceTo(start)).First().Value);
                arrayrfref.Append(xyzRef.OrderBy(p => p.Key.DistanceTo(start)).Last().Value);
            }
            
            // cross1Reference is projected and de-duplicated in the same way, and all surviving
            // references go into the openings dimension.
            xyzRef = new Dictionary<XYZ, Reference>();
            foreach (Autodesk.Revit.DB.Reference rf in cross1Reference)
            {
                Autodesk.Revit.DB.Line crossline1 = Autodesk.Revit.DB.Line.CreateBound(rf.GlobalPoint.Subtract(YaxisDirection.Multiply(10000)), rf.GlobalPoint.Add(YaxisDirection.Multiply(10000)));
                Autodesk.Revit.DB.XYZ intersect1 = this.GetIntersection(topdimShift, crossline1);
                if (intersect1 != null)
                    if (xyzRef.Where(p => p.Key.IsAlmostEqualTo(intersect1)).ToList().Count == 0)
                    {
                        xyzRef.Add(intersect1, rf);
                    }
            }
            Autodesk.Revit.DB.ReferenceArray crossArrayRef = new Autodesk.Revit.DB.ReferenceArray();
            foreach (KeyValuePair<XYZ, Reference> keyPair in xyzRef)
            {
                crossArrayRef.Append(keyPair.Value);
            }

            // cross2Reference is treated the same way and feeds the walls dimension.
            xyzRef = new Dictionary<XYZ, Reference>();
            foreach (Autodesk.Revit.DB.Reference rf in cross2Reference)
            {
                Autodesk.Revit.DB.Line crossline1 = Autodesk.Revit.DB.Line.CreateBound(rf.GlobalPoint.Subtract(YaxisDirection.Multiply(10000)), rf.GlobalPoint.Add(YaxisDirection.Multiply(10000)));
                Autodesk.Revit.DB.XYZ intersect1 = this.GetIntersection(topdimShift, crossline1);
                if (intersect1 != null)
                    if (xyzRef.Where(p => p.Key.IsAlmostEqualTo(intersect1)).ToList().Count == 0)
                    {
                        xyzRef.Add(intersect1, rf);
                    }
            }
            Autodesk.Revit.DB.ReferenceArray crossArrayRef2 = new Autodesk.Revit.DB.ReferenceArray();
            foreach (KeyValuePair<XYZ, Reference> keyPair in xyzRef)
            {
                crossArrayRef2.Append(keyPair.Value);
            }

            Autodesk.Revit.DB.Dimension d1 = null;


            // Counts how many dimensions are already stacked on the line. Each later dimension is
            // moved out by this count times the gap from the dialog.
            double divDimShift = 0;

            // The walls dimension stays on the line itself, so the next dimension moves one gap
            // out.
            if (f.cbZdi.Checked)
            {
                d1 = this.document.Create.NewDimension(this.view, topdimShift, crossArrayRef2);
                divDimShift = 1;
            }

            // The openings dimension is moved out by the current count: with the walls dimension
            // on and a 500 mm gap, that is 500 / 304.8 ≈ 1.64 ft along YaxisDirection. It also
            // gets window and door height tags.
            if (f.cbOtvory.Checked)
            {

                Autodesk.Revit.DB.Dimension d2 = this.document.Create.NewDimension(this.view, topdimShift, crossArrayRef);
                d2.Location.Move(YaxisDirection.Multiply(divDimShift * (double.Parse(f.txtMezera.Text)/304.8)));
                Autodesk.Revit.DB.FilteredElementCollector collector = new Autodesk.Revit.DB.FilteredElementCollector(document).OfClass(typeof(Autodesk.Revit.DB.Family));

                // A family counts as present when its name contains the tag family name. Only
                // missing families are loaded, from files in the add-in's icon folder.
                int familyTagCount = collector.Count(e1 => e1.Name.Contains("CS_Popis_vysky_dveri"));
                int familyTagCount2 = collector.Count(e1 => e1.Name.Contains("CS_Popis_vysky_okna_parapetu"));

                if (familyTagCount == 0)
                    document.LoadFamily(WelneVia.Application.ButtonIconsFolder + @"\CS_Popis_vysky_dveri.rfa");
                if (familyTagCount2 == 0)
                    document.LoadFamily(WelneVia.Application.ButtonIconsFolder + @"\CS_Popis_vysky_okna_parapetu.rfa");

                // Looks up the window tag by exact family name and stops at the first match.
                List<Autodesk.Revit.DB.FamilySymbol> tagSymbols = GetFirstFamilySymbol(document, Autodesk.Revit.DB.BuiltInCategory.OST_WindowTags);
                Autodesk.Revit.DB.FamilySymbol winTag = null;
                Autodesk.Revit.DB.FamilySymbol doorTag = null;
                foreach (Autodesk.Revit.DB.FamilySymbol fsymb in tagSymbols)
                {
                    if (fsymb.Family.Name == "CS_Popis_vysky_okna_parapetu")
                    {
                        winTag = fsymb;
                        break;
                    }
                }

                // The door loop has no break, so if several door tag types share the family name
                // the last one is used.
                tagSymbols = GetFirstFamilySymbol(document, Autodesk.Revit.DB.BuiltInCategory.OST_DoorTags);
                foreach (Autodesk.Revit.DB.FamilySymbol fsymb in tagSymbols)
                {
                    if (fsymb.Family.Name == "CS_Popis_vysky_dveri")
                    {
                        doorTag = fsymb;
                    }
                }

                Autodesk.Revit.DB.TagMode tgmode = Autodesk.Revit.DB.TagMode.TM_ADDBY_CATEGORY;
                Autodesk.Revit.DB.TagOrientation tgoro = Autodesk.Revit.DB.TagOrientation.Vertical;

                // AngleTo gives the angle between YaxisDirection and the view's up direction.
                // Within 1° of parallel or anti-parallel, the tags are horizontal; otherwise they
                // are vertical.
                double angleShift = YaxisDirection.AngleTo(view.UpDirection) * 180 / Math.PI;
                if (angleShift > 179 && angleShift < 181 || (angleShift > -1 && angleShift < 1))
                {
                    tgoro = Autodesk.Revit.DB.TagOrientation.Horizontal;
                }

                // The main wall's line direction, used to move each tag across the wall thickness.
                Autodesk.Revit.DB.XYZ wallDirection = ((mainWall.Location as Autodesk.Revit.DB.LocationCurve).Curve as Autodesk.Revit.DB.Line).Direction;

                if (winTag != null)
                {
                    foreach (KeyValuePair<Autodesk.Revit.DB.FamilyInstance, Autodesk.Revit.DB.XYZ> fiWin in fiWindow1Reference)
                    {

                        Autodesk.Revit.DB.Element elemType = this.document.GetElement(fiWin.Key.GetTypeId());
                        Autodesk.Revit.DB.FamilySymbol winType = elemType as Autodesk.Revit.DB.FamilySymbol;

                        // Move the window tag half the window type's thickness along the main
                        // wall's direction, or not at all when the type has no thickness.
                        Autodesk.Revit.DB.Parameter pWinThic = winType.get_Parameter(Autodesk.Revit.DB.BuiltInParameter.DOOR_THICKNESS);
                        double thickShift = pWinThic != null ? (pWinThic.AsDouble() / 2) : 0;

                        Autodesk.Revit.DB.IndependentTag tag = this.document.Create.NewTag(this.view, fiWin.Key, false, tgmode, tgoro, fiWin.Value);
                        // The tag is created by category and then switched to the loaded height
                        // tag type.
                        tag.ChangeTypeId(winTag.Id);

                        tag.Location.Move(wallDirection.Multiply(thickShift));
                        // Distance from the openings dimension line to the tag point. Moving by it
                        // along YaxisDirection brings the tag to that line, and the ±0.5 ft puts
                        // it just beside the line. The sign depends on whether YaxisDirection
                        // matches the view's up direction or the negated right direction.
                        double shift_tag = d2.Curve.Distance(fiWin.Value);
                        if (YaxisDirection.IsAlmostEqualTo(view.UpDirection) || YaxisDirection.IsAlmostEqualTo(view.RightDirection.Negate()))
                        {
                            shift_tag -= 0.5;
                        }
                        else
                        {
                            shift_tag += 0.5;
                        }
                        tag.Location.Move(YaxisDirection.Multiply(shift_tag));
                    }


                }

                if (doorTag != null)
                {
                    foreach (KeyValuePair<Autodesk.Revit.DB.FamilyInstance, Autodesk.Revit.DB.XYZ> fiDoor in fiDoor1Reference)
                    {
                        Autodesk.Revit.DB.Element elemType = this.document.GetElement(fiDoor.Key.GetTypeId());

                        Autodesk.Revit.DB.FamilySymbol doorType = elemType as Autodesk.Revit.DB.FamilySymbol;
                        double thickShift = 0;

                        // The door shift is half of one of two sums. If the type has the width
                        // parameter, it is the width plus the named instance parameter when that
                        // exists. Otherwise it is the door thickness, or 0. For example, a width
                        // of 0.5 ft and 0.1 ft give 0.3 ft.
                        Autodesk.Revit.DB.Parameter pWallThickness = doorType.get_Parameter(Autodesk.Revit.DB.BuiltInParameter.WALL_ATTR_WIDTH_PARAM);
                        Autodesk.Revit.DB.Parameter pThickThreshold = fiDoor.Key.get_Parameter("Tloušťka ostění u dveří");
                        Autodesk.Revit.DB.Parameter pDoorThic = doorType.get_Parameter(Autodesk.Revit.DB.BuiltInParameter.DOOR_THICKNESS);


                        if (pWallThickness != null)
                        {
                            thickShift += (pWallThickness.AsDouble());
                            if (pThickThreshold != null)
                            {
                                thickShift += (pThickThreshold.AsDouble());
                            }

                        }
                        else
                        {
                            if (pDoorThic != null)
                                thickShift += (pDoorThic.AsDouble());
                        }


                        thickShift /= 2;

                        Autodesk.Revit.DB.IndependentTag tag = this.document.Create.NewTag(this.view, fiDoor.Key, false, tgmode, tgoro, fiDoor.Value);
                        tag.ChangeTypeId(doorTag.Id);

                        // As with windows, the door tag moves across the wall first and then along
                        // YaxisDirection to sit 0.5 ft off the openings dimension.
                        tag.Location.Move(wallDirection.Multiply(thickShift));
                        double shift_tag = d2.Curve.Distance(fiDoor.Value);
                        if (YaxisDirection.IsAlmostEqualTo(view.UpDirection) || YaxisDirection.IsAlmostEqualTo(view.RightDirection.Negate()))
                        {
                            shift_tag -= 0.5;
                        }
                        else
                        {
                            shift_tag += 0.5;
                        }
                        tag.Location.Move(YaxisDirection.Multiply(shift_tag));
                    }
                }
                // After the openings dimension the count is 2 regardless of the walls option. So
                // the overall dimension always sits two gaps out when openings are dimensioned,
                // and one gap out when only the walls dimension is made.
                divDimShift = 2;
            }


            if (f.cbHrany.Checked)
            {
                // Uses only the two extreme references, so it spans the whole run.
                Autodesk.Revit.DB.Dimension dOverall = this.document.Create.NewDimension(this.view, topdimShift, arrayrfref);
                dOverall.Location.Move(YaxisDirection.Multiply(divDimShift * (double.Parse(f.txtMezera.Text) / 304.8))); // 304.8=1ft
            }

            // One commit creates all the dimensions, loaded families and tags together.
            dimensionTx.Commit();


        }

        /// <summary>
        /// Returns null when the lines do not meet or no result array comes back. Callers use null
        /// to skip a reference.
        /// </summary>
        private Autodesk.Revit.DB.XYZ GetIntersection(Autodesk.Revit.DB.Line line1, Autodesk.Revit.DB.Line line2)
        {
            Autodesk.Revit.DB.IntersectionResultArray resArr;

            // If multiple solutions, arbitrarily take the first one
            Autodesk.Revit.DB.SetComparisonResult result = line1.Intersect(line2, out resArr);
            // Revit reports two curves that cross at a point as Overlap, so any other result means
            // there is no usable point.
            if (result != Autodesk.Revit.DB.SetComparisonResult.Overlap)
                return null;

            if (resArr == null)
                return null;

            Autodesk.Revit.DB.IntersectionResult ir = resArr[0];
            return ir.XYZPoint;
        }

        /// <summary>
        /// Collect the walls joined to the given wall, following the joins recursively.
        /// </summary>
        private void getjoinedWalls(Wall wall, Wall prevWall)
        {
            Autodesk.Revit.DB.LocationCurve lc1 = wall.Location as Autodesk.Revit.DB.LocationCurve;
            Autodesk.Revit.DB.Line wall1Line = lc1.Curve as Autodesk.Revit.DB.Line;

            if (prevWall == null)
            {
                int WallEnd = 0;
                if (Math.Abs(wall1Line.Direction.X) > Math.Abs(wall1Line.Direction.Y))
                {
                    if (wall1Line.Direction.X > 0)
                    {
                        WallEnd = 1;
                    }
                }

                List<Autodesk.Revit.DB.Element> ee1 = lc1.get_ElementsAtJoin(WallEnd).OfType<Autodesk.Revit.DB.Element>().Where(p => p.Id != wall.Id).ToList();

                foreach (Autodesk.Revit.DB.Element ele in ee1)
                {
                    if (ele is Autodesk.Revit.DB.Wall)
                    {
                        Autodesk.Revit.DB.Wall neighbourWall = ele as Autodesk.Revit.DB.Wall;
                        if (joinedWall.Where(p => p.Id == neighbourWall.Id).ToList().Count == 0)
                        {
                            joinedWall.Add(neighbourWall);
                        }
                        getjoinedWalls(neighbourWall, wall);
                    }
                }
            }
            else
            {
                List<Autodesk.Revit.DB.Element> ee1 = lc1.get_ElementsAtJoin(0).OfType<Autodesk.Revit.DB.Element>().Where(p => p.Id != wall.Id && p.Id != prevWall.Id).ToList();
                List<Autodesk.Revit.DB.Element> ee2 = lc1.get_ElementsAtJoin(1).OfType<Autodesk.Revit.DB.Element>().Where(p => p.Id != wall.Id && p.Id != prevWall.Id).ToList();

                if (ee1.Count > 0)
                {
                    foreach (Autodesk.Revit.DB.Element ele in ee1)
                    {
                        if (ele is Autodesk.Revit.DB.Wall)
                        {
                            Autodesk.Revit.DB.Wall neighbourWall = ele as Autodesk.Revit.DB.Wall;
                            if (joinedWall.Where(p => p.Id == neighbourWall.Id).ToList().Count == 0)
                            {
                                joinedWall.Add(neighbourWall);
                            }

                            if (neighbourWall.Id == lastWall.Id)
                                break;

                            getjoinedWalls(neighbourWall, wall);
                        }
                    }
                }
                else
                {
                    foreach (Autodesk.Revit.DB.Element ele in ee2)
                    {
                        if (ele is Autodesk.Revit.DB.Wall)
                        {
                            Autodesk.Revit.DB.Wall neighbourWall = ele as Autodesk.Revit.DB.Wall;
                            if (joinedWall.Where(p => p.Id == neighbourWall.Id).ToList().Count == 0)
                            {
                                joinedWall.Add(neighbourWall);
                            }

                            if (neighbourWall.Id == lastWall.Id)
                                break;

                            getjoinedWalls(neighbourWall, wall);
                        }
                    }
                }
            }

        }

        /// <summary>
        /// Retrieve elements of the given target type and built-in
        /// category in which they are used in the current document.
        /// </summary>
        private static Autodesk.Revit.DB.FilteredElementCollector GetElementsOfType(Autodesk.Revit.DB.Document doc, System.Type type, Autodesk.Revit.DB.BuiltInCategory bic)
        {
            // Both filters are applied to the same collector, so only elements of both the
            // category and the class remain. The collector is returned unevaluated.
            Autodesk.Revit.DB.FilteredElementCollector collector = new Autodesk.Revit.DB.FilteredElementCollector(doc);

            // Filter by built-in-category and class

            collector.OfCategory(bic);
            collector.OfClass(type);
            return collector;
        }

        /// <summary>
        /// Return all family symbols of the given
        /// built-in category in the current document.
        /// </summary>
        private static Autodesk.Revit.DB.FilteredElementCollector GetFamilySymbols(Autodesk.Revit.DB.Document doc, Autodesk.Revit.DB.BuiltInCategory bic)
        {
            // Narrows the collector to family types (FamilySymbol) of the category.
            return GetElementsOfType(doc, typeof(Autodesk.Revit.DB.FamilySymbol), bic);
        }

        /// <summary>
        /// Return the family symbols found for the given built-in category.
        /// </summary>
        private static List<Autodesk.Revit.DB.FamilySymbol> GetFirstFamilySymbol(Autodesk.Revit.DB.Document doc, Autodesk.Revit.DB.BuiltInCategory bic)
        {
            // Returns every family type of the category as a list, not just the first one. The
            // callers search it by family name.
            List<Autodesk.Revit.DB.FamilySymbol> fSymbols = DimensionWalls.GetFamilySymbols(doc, bic).OfType<Autodesk.Revit.DB.FamilySymbol>().ToList();

            System.Diagnostics.Debug.Assert(null != fSymbols, string.Format("expected at least one {0} symbol in project", bic.ToString()));
            return fSymbols;
        }
    }
}
