/*
 * Turns a Revit room into an area whose boundary goes around chosen wall openings, then writes the
 * room's total area into room parameters. Calculate drives the whole run. It checks a "calculated"
 * flag, makes sure a boundary line subcategory exists, finds the room's walls with getWallsRoom,
 * and casts rays in a temporary 3D view to measure openings as rectangles (NalezenyOtvor). The
 * found openings are numbered with temporary text notes and shown in a SelectOpenings dialog,
 * whose onSelect and onClose events fill vybranyotvor and the static pokracovat flag. Only after
 * that does one committed transaction replace the room's area boundary lines and area, and
 * getRoomParameter supplies the parameters written.
 */
using System;
using System.Linq;
using System.Collections;
using System.Collections.Generic;
using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;

using static WelneVia.Application;



namespace PlochaMistnosti
{
    /// <summary>
    /// Callers must set document, uidoc and view before calling Calculate. view carries the probe
    /// curve, the text notes, the bounding boxes and the geometry options, and its name picks the
    /// area plan that receives the result.
    /// </summary>
    class CalculateRoomArea
    {
        public UIApplication uiApp;
        public UIDocument uidoc;
        public Document document;
        public View view;

        /// <summary>
        /// Set in Calculate to a line style whose name contains "hranice mistnosti". It stays null
        /// when no style matches.
        /// </summary>
        public GraphicsStyle selectedStyle = null;

        /// <summary>
        /// Openings chosen in the SelectOpenings dialog, assigned by f_onSelect. Only these are cut
        /// into the area boundary. The list starts empty, so if the dialog never raises onSelect
        /// the boundary follows the room's own boundary segments.
        /// </summary>
        public List<NalezenyOtvor> vybranyotvor = new List<NalezenyOtvor>();

        /// <summary>
        /// Static, so all instances share it. Calculate sets it to true before the dialog, and
        /// f_onClose sets it to false, which makes Calculate return after the dialog without
        /// writing anything.
        /// </summary>
        static bool pokracovat = true;

        public CalculateRoomArea()
        {

        }

        public Result Calculate(Room room)
        {
            // getRoomParameter may bind a new shared parameter, which needs an open transaction.
            // That is why this one is opened. Both paths roll it back, so the lookup leaves no
            // binding behind.
            Transaction transaction = new Transaction(document, "check style");
            transaction.Start();

            /// Zjisteni zda uz byla spocitana

            string stringVlajkaVyhodnoceno = LocalizationManager.GetString("Plocha Plocha spocitana", WelneVia.Application.currentCulture);
            Parameter paramVlajkaVyhodnoceno = getRoomParameter(room, stringVlajkaVyhodnoceno, ParameterType.Text, document);

            if (paramVlajkaVyhodnoceno != null)
            {
                // The flag counts as set only when it equals the localized "Ano", the value a
                // finished run writes at the end. Any other value goes on without asking.
                if (paramVlajkaVyhodnoceno.AsString() == LocalizationManager.GetString("Ano", WelneVia.Application.currentCulture))
                {
                    TaskDialog dialog = new TaskDialog(LocalizationManager.GetString("Plocha mistnosti", WelneVia.Application.currentCulture))
                    {
                        TitleAutoPrefix = false,
                        MainIcon = TaskDialogIcon.TaskDialogIconWarning,
                        MainInstruction = LocalizationManager.GetString("Plocha mistnost", WelneVia.Application.currentCulture) + " " +
                        room.Name + " " + LocalizationManager.GetString("Plocha jiz spocitana", WelneVia.Application.currentCulture),
                        CommonButtons = TaskDialogCommonButtons.Yes | TaskDialogCommonButtons.No,
                        DefaultButton = TaskDialogResult.Yes,
                    };
                    TaskDialogResult result = dialog.Show();
                    // Only an explicit No cancels. Yes, or any other dialog result, goes on to
                    // recalculate.
                    if (result == TaskDialogResult.No)
                    {
                        transaction.RollBack();
                        return Result.Cancelled;
                    }

                }
            }
            transaction.RollBack();



            // Reset here because the static flag may still be false from an earlier run that was
            // closed.
            pokracovat = true;

            try
            {
               // createNewStyle opens its own transaction, so it has to run here while no other
               // transaction is open. Any exception it throws is ignored, and the run goes on
               // without the subcategory.
               createNewStyle();
            }
            catch (Exception ex)
            {
            }

            transaction = new Transaction(document, "check style");
            transaction.Start();

            // The throwaway detail curve, from the origin to (10, 10, 0) feet, only serves to ask
            // which line styles a detail curve in this view may use.
            DetailCurve myDetailcurve = document.Create.NewDetailCurve(view, Line.CreateBound(new XYZ(0, 0, 0), new XYZ(10, 10, 0)));
            List<ElementId> styls = myDetailcurve.GetLineStyleIds().ToList<ElementId>();
            foreach (ElementId id in styls)
            {
                Element ele = document.GetElement(id);
                if (ele is GraphicsStyle)
                {
                    GraphicsStyle style = ele as GraphicsStyle;
                    // The match ignores case and accepts a substring. If several styles match, the
                    // last one in GetLineStyleIds order is kept.
                    if (style.Name.ToLower().Contains("hranice mistnosti"))
                    {
                        selectedStyle = style;
                    }

                }
            }

            // Rolling back removes the probe curve again.
            transaction.RollBack();


            // This checks only that the document has an area plan view family type. It does not
            // check the type of the active view.
            ViewFamilyType newTypeArea = new FilteredElementCollector(document)
            .OfClass(typeof(ViewFamilyType))
            .Cast<ViewFamilyType>()
            .FirstOrDefault(x => ViewFamily.AreaPlan == x.ViewFamily);
            if (newTypeArea == null)
            {
                System.Windows.Forms.MessageBox.Show("Run this command in area plan please.");
                return Result.Cancelled;
            }

            /// zjisteni sten v mistnosti

            var wallsRoom = getWallsRoom(room);
            // getWallsRoom returns null when the room's geometry cannot be calculated.
            if (wallsRoom == null)
            {
                return Result.Failed;
            }

            // nalezenyOtvor collects the measured openings of all walls. openStartPoints holds one
            // wall's ray start points and is cleared after each wall. vyhledano keeps the ids
            // already recorded, so an element found from one wall is not recorded again from
            // another.
            List<NalezenyOtvor> nalezenyOtvor = new List<NalezenyOtvor>();
            List<OpenStartPoint> openStartPoints = new List<OpenStartPoint>();
            List<int> vyhledano = new List<int>();

            foreach (int wallId in wallsRoom)
            {
                // Each wall is handled in its own transaction, which is always rolled back. This
                // discards the isometric 3D view created below for ray casting.
                transaction = new Transaction(uidoc.Document, "Plocha");
                transaction.Start();

                Wall wall = document.GetElement(new ElementId(wallId)) as Wall;
                double tloustka = wall.WallType.Width;
                // Only straight walls are measured. A wall on an arc is skipped.
                if ((wall.Location as LocationCurve).Curve is Arc)
                {
                    transaction.RollBack();
                    continue;
                }
                var line = (wall.Location as LocationCurve).Curve as Line;

                double zordinate = line.GetEndPoint(0).Z;


                XYZ startLine = new XYZ(line.GetEndPoint(0).X, line.GetEndPoint(0).Y, zordinate);
                XYZ endLine = new XYZ(line.GetEndPoint(1).X, line.GetEndPoint(1).Y, zordinate);

                // (Y, -X) turns the wall direction 90° clockwise in plan, so direction (1,0,0)
                // gives the normal (0,-1,0). The probes below decide whether that side faces the
                // room.
                var normala = new XYZ(line.Direction.Y, -line.Direction.X, line.Direction.Z);
                var distance = startLine.DistanceTo(endLine);
                var step = distance / 100;


                bool vstup = false;
                // The probes test 99 evenly spaced points, from 1% to 99% of the length and never
                // the ends, with short lines reaching just past half the wall width. A 5 ft wall
                // gives a step of 0.05 ft. If any probe enters the room, the normal faces the
                // room; otherwise it is flipped.
                for (int i = 1; i < 100; i++)
                {
                    var tp1 = startLine.Add(line.Direction.Multiply(i * step));
                    Line probe = Line.CreateBound(tp1, tp1.Add(normala.Multiply(tloustka / 2 + 0.027412280701754384)));

                    XYZ koncovy;

                    if (JonUtils.IntersectRoom(room, probe, out koncovy, zordinate, document))
                    {
                        vstup = true;
                        break;
                    }

                }
                if (!vstup)
                {
                    normala = normala.Negate();
                }
                // Moves the start point half the wall type width toward the room. That puts it on
                // the room-side face when the location line runs through the wall centre.
                startLine = startLine.Add(normala.Multiply(tloustka / 2));



                ViewFamilyType newType = new FilteredElementCollector(document)
                .OfClass(typeof(ViewFamilyType))
                .Cast<ViewFamilyType>()
                .FirstOrDefault(x => ViewFamily.ThreeDimensional == x.ViewFamily);
                // Ray casting with ReferenceIntersector needs a View3D, so an isometric view is
                // made from the first 3D view family type found.
                View3D threeD = View3D.CreateIsometric(document, newType.Id);
                ReferenceIntersector wallIntersector = new ReferenceIntersector(threeD);
                // The wall's bounding box in the plan view limits the search to elements that
                // overlap the wall.
                BoundingBoxXYZ bb = wall.get_BoundingBox(view);
                Outline outline = new Outline(bb.Min, bb.Max);

                List<Element> allElementsInBB = new List<Element>();
                try
                {
                    BoundingBoxIntersectsFilter filter = new BoundingBoxIntersectsFilter(outline);
                    FilteredElementCollector collector = new FilteredElementCollector(document, view.Id);
                    // The candidates are windows, doors, generic models and walls shown in the
                    // view whose box intersects the wall's box.
                    var f1 = new ElementCategoryFilter(BuiltInCategory.OST_Windows);
                    var f2 = new ElementCategoryFilter(BuiltInCategory.OST_Doors);
                    var f3 = new ElementCategoryFilter(BuiltInCategory.OST_GenericModel);
                    var f4 = new ElementCategoryFilter(BuiltInCategory.OST_Windows);
                    var f5 = new ElementCategoryFilter(BuiltInCategory.OST_Walls);

                    List<ElementFilter> f = new List<ElementFilter>();
                    f.Add(f1);
                    f.Add(f2);
                    f.Add(f3);
                    f.Add(f4);
                    f.Add(f5);

                    var f6 = new LogicalOrFilter(f);

                    var f7 = new LogicalAndFilter(filter, f6);

                    allElementsInBB = collector.WherePasses(f7).ToList();

                }
                catch (Autodesk.Revit.Exceptions.ArgumentException)
                {
                    // An invalid outline throws here. The wall is then skipped and its
                    // transaction rolled back.
                    transaction.RollBack();
                    continue;
                }

                foreach (Element element in allElementsInBB)
                {
                    if (element is Wall)
                    {
                        Wall stena = element as Wall;
                        // Any wall in the box with a base offset below this value, including the
                        // measured wall itself since it lies in its own box, gets an opening start
                        // point at the host wall's room-side start.
                        var param = stena.get_Parameter(BuiltInParameter.WALL_BASE_OFFSET);
                        if (param != null)
                        {
                            double val = param.AsDouble();
                            if (val < 5.905511811023622)
                            {
                                OpenStartPoint openStartPoint = new OpenStartPoint();
                                openStartPoint.starPoint = startLine;
                                openStartPoint.otvorElementID = stena.Id;

                                openStartPoints.Add(openStartPoint);
                            }
                        }

                        // Walls other than curtain walls stop here. Curtain walls go on and are
                        // measured through their geometry, like windows and doors.
                        if (stena.WallType.Kind != WallKind.Curtain)
                        {
                            continue;
                        }
                    }

                    // The extent starts inverted at ±10000 ft. If the element has no curve inside
                    // any GeometryInstance, the extent stays inverted even after padding, no hit
                    // can fall inside it, and the element gives no opening.
                    double minx = 10000;
                    double maxx = -10000;
                    double miny = 10000;
                    double maxy = -10000;
                    //------------------------------
                    Options opt = new Options();
                    opt.View = view;
                    opt.ComputeReferences = true;
                    // Including non-visible objects lets hidden curves of the family geometry
                    // widen the extent.
                    opt.IncludeNonVisibleObjects = true;

                    GeometryElement geomElem = element.get_Geometry(opt);


                    foreach (GeometryObject geomObj in geomElem)
                    {
                        GeometryInstance geomInstance = geomObj as GeometryInstance;

                        if (null != geomInstance)
                        {
                            foreach (GeometryObject instObj in geomInstance.SymbolGeometry)
                            {

                                Curve curve = instObj as Curve;
                                if (curve != null)
                                {
                                    // Symbol geometry lies in family coordinates. The instance
                                    // transform moves each curve into model coordinates before its
                                    // end points are compared.
                                    curve = curve.CreateTransformed(geomInstance.Transform);

                                    // The extent is built from both end points of each curve.
                                    var pt1 = curve.GetEndPoint(0);
                                    var pt2 = curve.GetEndPoint(1);
                                    if (pt1.X > maxx) maxx = pt1.X;
                                    if (pt1.X < minx) minx = pt1.X;

                                    if (pt1.Y > maxy) maxy = pt1.Y;
                                    if (pt1.Y < miny) miny = pt1.Y;

                                    if (pt2.X > maxx) maxx = pt2.X;
                                    if (pt2.X < minx) minx = pt2.X;

                                    if (pt2.Y > maxy) maxy = pt2.Y;
                                    if (pt2.Y < miny) miny = pt2.Y;
                                }
                            }
                        }
                    }


                    // Pads the extent by 0.001 ft, so hits lying exactly on an edge pass the
                    // strict comparisons below.
                    minx = minx - 0.001;
                    miny = miny - 0.001;
                    maxx = maxx + 0.001;
                    maxy = maxy + 0.001;
                    BoundingBoxXYZ bb1 = element.get_BoundingBox(view);
                    // The ray runs at the middle height of the element's box, so it passes through
                    // the opening and not above or below it.
                    zordinate = (bb1.Min.Z + bb1.Max.Z) / 2;
                    // The origin is the room-side start point at that height, moved 10 mm (10 /
                    // 304.8 ft) away from the room into the wall and 1 mm along the wall. The ray
                    // along the wall direction therefore runs inside the wall's thickness.
                    XYZ rayOrigin = new XYZ(startLine.X, startLine.Y, zordinate).Add(normala.Negate().Multiply(10 / 304.8)).Add(line.Direction.Multiply(1 / 304.8));

                    var referenceWithContextsA = wallIntersector.Find(rayOrigin, line.Direction).ToList();
                    // Hits are sorted nearest first, so the first accepted hit is the one closest
                    // to the wall start.
                    List<ReferenceWithContext> referenceWithContexts = referenceWithContextsA.OrderBy(p => p.Proximity).ToList();

                    foreach (ReferenceWithContext context in referenceWithContexts)
                    {
                        if (context.GetReference().ElementReferenceType == ElementReferenceType.REFERENCE_TYPE_NONE)
                        {
                            continue;
                        }

                        XYZ ptt = new XYZ(context.GetReference().GlobalPoint.X, context.GetReference().GlobalPoint.Y, context.GetReference().GlobalPoint.Z);

                        // vypustit otvor v mistnosti

                        XYZ koncovy;
                        // A hit is accepted only if a line one wall width long from it toward the
                        // room reaches the room, and the hit lies inside the element's padded plan
                        // extent. The element is then recorded once, and its search stops.
                        Line probe = Line.CreateBound(ptt, ptt.Add(normala.Multiply(tloustka)));
                        if (JonUtils.IntersectRoom(room, probe, out koncovy, zordinate, document))
                        {
                            if (ptt.X > minx && ptt.X < maxx && ptt.Y > miny && ptt.Y < maxy)
                            {
                                if (!vyhledano.Contains(element.Id.IntegerValue))
                                {
                                    OpenStartPoint openStartPoint = new OpenStartPoint();
                                    openStartPoint.starPoint = ptt;
                                    openStartPoint.otvorElementID = element.Id;

                                    vyhledano.Add(element.Id.IntegerValue);
                                    openStartPoints.Add(openStartPoint);
                                }

                                break;
                            }
                        }

                    }
                }

                // For each start point, two rays along the wall find the nearest wall faces on
                // either side, which give the width. A third ray, away from the room, finds the
                // back of the opening, which gives the depth.
                foreach (OpenStartPoint osp in openStartPoints)
                {
                    NalezenyOtvor otvor = new NalezenyOtvor();
                    otvor.otvorElementID = osp.otvorElementID;

                    XYZ p1 = null, p2 = null;
                    // p01 lies 10 mm along the wall from the recorded start point. All three rays
                    // start from it.
                    XYZ p01 = osp.starPoint.Add(line.Direction.Multiply(10 / 304.8));
                    zordinate = osp.starPoint.Z;

                    var referenceWithContextsA = wallIntersector.Find(p01, line.Direction).ToList();
                    List<ReferenceWithContext> referenceWithContexts = referenceWithContextsA.OrderBy(p => p.Proximity).ToList();

                    foreach (ReferenceWithContext context in referenceWithContexts)
                    {
                        if (context.GetReference().ElementReferenceType == ElementReferenceType.REFERENCE_TYPE_NONE)
                        {
                            continue;
                        }

                        Element prvek = document.GetElement(context.GetReference());
                        // Only hits on wall elements bound the opening. Hits on other categories,
                        // such as the window or door itself, are passed over.
                        if (prvek.Category.Id.IntegerValue == (int)BuiltInCategory.OST_Walls)
                        {
                            p1 = context.GetReference().GlobalPoint;
                            break;
                        }
                    }

                    referenceWithContextsA = wallIntersector.Find(p01, line.Direction.Negate()).ToList();
                    referenceWithContexts = referenceWithContextsA.OrderBy(p => p.Proximity).ToList();

                    foreach (ReferenceWithContext context in referenceWithContexts)
                    {
                        if (context.GetReference().ElementReferenceType == ElementReferenceType.REFERENCE_TYPE_NONE)
                        {
                            continue;
                        }

                        Element prvek = document.GetElement(context.GetReference());
                        if (prvek.Category.Id.IntegerValue == (int)BuiltInCategory.OST_Walls)
                        {
                            p2 = context.GetReference().GlobalPoint;
                            break;
                        }
                    }

                    double width = 0;


                    // If either side found no wall hit, the width stays 0 and the opening is
                    // dropped further down.
                    if (p1 != null && p2 != null)
                    {
                        // Both jamb points move 10 mm along the room-facing normal. For jamb hits
                        // 0.9 m apart, width is about 2.953 ft.
                        p1 = p1.Add(normala.Multiply(10 / 304.8));
                        p2 = p2.Add(normala.Multiply(10 / 304.8));

                        // p4 is the forward jamb and p1 the backward one. p3 and p2 are set later
                        // behind p1 and p4, so the corners go round as p1, p4, p2, p3.
                        otvor.p4 = p1;
                        otvor.p1 = p2;

                        width = p1.DistanceTo(p2);
                    }

                    // hloubka otvoru
                    double hloubka = 0;
                    XYZ zadniBod = null;

                    referenceWithContextsA = wallIntersector.Find(p01, normala.Negate()).ToList();
                    referenceWithContexts = referenceWithContextsA.OrderBy(p => p.Proximity).ToList();

                    foreach (ReferenceWithContext context in referenceWithContexts)
                    {
                        if (context.GetReference().ElementReferenceType == ElementReferenceType.REFERENCE_TYPE_NONE)
                        {
                            continue;
                        }

                        // If looking up the hit element throws, the error is ignored and the hit
                        // is still used as the back of the opening.
                        try
                        {
                            Element prvek = document.GetElement(context.GetReference());
                            if (prvek.Category.Id.IntegerValue == (int)BuiltInCategory.OST_Floors)
                            {
                                continue;
                            }
                        }
                        catch
                        {
                        }

                        // A hit farther away than the wall width is clamped: the back point is
                        // placed one wall width behind p01.
                        if (context.Proximity > wall.Width)
                        {
                            zadniBod = p01.Add(normala.Negate().Multiply(wall.Width));
                        }
                        else
                        {
                            zadniBod = context.GetReference().GlobalPoint;
                        }
                        break;
                    }

                    // Without any usable hit, the back point is one wall width behind a point
                    // lying 10 mm toward the room from p01.
                    if (zadniBod == null)
                    {
                        zadniBod = p01.Add(normala.Multiply(10 / 304.8)).Add(normala.Negate().Multiply(wall.Width));
                    }

                    XYZ koncovy;
                    // A 1 ft line from p01 toward the room is tested against the room. The depth
                    // is the distance from the returned koncovy to the back point, and the back
                    // corners are set at that depth behind the jambs.
                    Line vstupniLine = Line.CreateBound(p01, p01.Add(normala.Multiply(1)));
                    if (JonUtils.IntersectRoom(room, vstupniLine, out koncovy, zordinate, document))
                    {
                        if (koncovy != null && zadniBod != null && otvor.p1 != null)
                        {
                            hloubka = koncovy.DistanceTo(zadniBod);
                            otvor.p3 = otvor.p1.Add(normala.Negate().Multiply(hloubka));
                            otvor.p2 = otvor.p4.Add(normala.Negate().Multiply(hloubka));
                        }
                    }

                    // Feet become millimetres (×304.8), and square millimetres become square
                    // metres (÷1,000,000). A width of 2.953 ft and a depth of 0.984 ft are 900 mm
                    // and 300 mm, which gives 0.27 m².
                    double openingArea = width * 304.8 * (hloubka * 304.8) / 1000000;

                    // The area is zero when a side had no wall hit (width 0) or the room was not
                    // reached (depth 0). So every opening kept has all four corners set.
                    if (openingArea == 0)
                    {
                        continue;
                    }

                    otvor.plocha = openingArea;
                    nalezenyOtvor.Add(otvor);

                }
                // Cleared, so the next wall measures only its own start points.
                openStartPoints.Clear();

                // The results stay in memory only. Rolling back discards the 3D view and anything
                // else this wall's pass created.
                transaction.RollBack();
            }

            /// Vykreslit este infotext


            transaction = new Transaction(document, "create line");
            // This transaction holds the text note types and number notes only while the dialog is
            // open. It is rolled back afterwards.
            transaction.Start();


            // Vytvoření ElementClassFilter pro filtrování typů u kterých prvek pracuje
            var textFilter = new ElementClassFilter(typeof(TextNoteType));

            // Vytvoření FilteredElementCollector pro filtrování elementů
            var textCollector = new FilteredElementCollector(document);

            // A text type named CS_Arial_5mm is reused when exactly one exists. Otherwise the
            // first text type is duplicated under that name, with a 5 mm size (5 / 304.8 ft) and
            // background, box visibility and leader offset set to 0.
            List<TextNoteType> textFonts = textCollector.WherePasses(textFilter)
                      .OfType<TextNoteType>()
                      .Where(p => p.Name == "CS_Arial_5mm").ToList();

            TextNoteType textType5mm = null;
            if (textFonts.Count == 1)
            {
                textType5mm = textFonts[0];
            }
            else
            {
                TextNoteType firstTextType = textCollector.WherePasses(textFilter).OfType<TextNoteType>().First();

                if (firstTextType != null)
                {
                    textType5mm = firstTextType.Duplicate("CS_Arial_5mm") as TextNoteType;
                    textType5mm.get_Parameter(BuiltInParameter.TEXT_SIZE).Set(5 / 304.8);
                    textType5mm.get_Parameter(BuiltInParameter.TEXT_BACKGROUND).Set(0);
                    textType5mm.get_Parameter(BuiltInParameter.TEXT_BOX_VISIBILITY).Set(0);
                    textType5mm.get_Parameter(BuiltInParameter.LEADER_OFFSET_SHEET).Set(0);
                }

            }


            // Same lookup or duplication for CS_Arial_10mm, with a 10 mm size.
            List<TextNoteType> textFonts1 = textCollector.WherePasses(textFilter)
                      .OfType<TextNoteType>()
                      .Where(p => p.Name == "CS_Arial_10mm").ToList();

            TextNoteType textType10mm = null;
            if (textFonts1.Count == 1)
            {
                textType10mm = textFonts1[0];
            }
            else
            {
                TextNoteType firstTextType = textCollector.WherePasses(textFilter).OfType<TextNoteType>().First();

                if (firstTextType != null)
                {
                    textType10mm = firstTextType.Duplicate("CS_Arial_10mm") as TextNoteType;
                    textType10mm.get_Parameter(BuiltInParameter.TEXT_SIZE).Set(10 / 304.8);
                    textType10mm.get_Parameter(BuiltInParameter.TEXT_BACKGROUND).Set(0);
                    textType10mm.get_Parameter(BuiltInParameter.TEXT_BOX_VISIBILITY).Set(0);
                    textType10mm.get_Parameter(BuiltInParameter.LEADER_OFFSET_SHEET).Set(0);
                }

            }


            int poradi = 1;
            List<TextNote> textNotes = new List<TextNote>();
            foreach (var otvor in nalezenyOtvor)
            {
                // Each label sits at the average of the four corners, the centre of the rectangle.
                // Numbers start at 1 and follow the order of nalezenyOtvor, the same list the
                // dialog receives.
                XYZ stredotvoru = (otvor.p1 + otvor.p2 + otvor.p3 + otvor.p4) / 4;
                TextNote textNote = document.Create.NewTextNote(view, stredotvoru, view.RightDirection, view.UpDirection, 10.5, TextAlignFlags.TEF_ALIGN_CENTER, poradi.ToString());
                textNote.TextNoteType = textType5mm;
                textNote.Width = 1;
                textNotes.Add(textNote);
                poradi++;
            }


            uidoc.ShowElements(room);

            // Points that RWData stored on the room earlier are handed to the dialog as
            // popsanyOtvory.
            List<XYZ> otvoryCoordinates = RWData.ReadRoom(room);

            // ShowDialog blocks until the dialog closes. Any onSelect or onClose raised meanwhile
            // has already updated vybranyotvor or pokracovat when it returns.
            using (SelectOpenings selectOpenings = new SelectOpenings())
            {
                selectOpenings.otvoryTextNote = textNotes;
                selectOpenings.roomID = room.Id;
                selectOpenings.document = document;
                selectOpenings.onSelect += f_onSelect;
                selectOpenings.onClose += f_onClose;
                selectOpenings.nalezenyOtvors = nalezenyOtvor;
                selectOpenings.popsanyOtvory = otvoryCoordinates;
                selectOpenings.init();
                selectOpenings.ShowDialog();
            }


            // Rolling back removes the number notes and any duplicated text types, whatever the
            // user chose.
            transaction.RollBack();


            // After onClose, the method returns Succeeded even though nothing in the model has
            // changed.
            if (pokracovat == false)
            {
                return Result.Succeeded;
            }

            transaction = new Transaction(document, "create line");
            transaction.Start();

            double openingsArea = 0;

            CurveArray curveArray = new CurveArray();

            List<XYZ> red = new List<XYZ>();
            // Builds the new boundary from the room's boundary segments. Arc segments are copied
            // unchanged. Straight segments are copied whole, or split around the selected openings
            // that lie on them.
            var boundarySegment = room.GetBoundarySegments(new SpatialElementBoundaryOptions());
            if (null != boundarySegment)
            {
                if (0 != boundarySegment.Count)
                {
                    foreach (IList<BoundarySegment> segmentList in boundarySegment)
                    {
                        foreach (BoundarySegment boundary in segmentList)
                        {
                            if (boundary.Curve is Arc)
                            {
                                curveArray.Append(boundary.Curve);
                            }
                            else
                            {
                                Line line = boundary.Curve as Line;

                                XYZ xx = boundary.Curve.GetEndPoint(0);
                                XYZ yy = boundary.Curve.GetEndPoint(1);
                                List<NalezenyOtvor> vybraneOtvoryBoundaryLine = new List<NalezenyOtvor>();
                                foreach (NalezenyOtvor otv in vybranyotvor)
                                {

                                    XYZ centerXY = (otv.p1 + otv.p4) / 2;
                                    XYZ centerXYZ = new XYZ(centerXY.X, centerXY.Y, xx.Z);
                                    // A selected opening belongs to this segment when the midpoint
                                    // of its front edge p1–p4, moved to the segment's height, lies
                                    // within 0.0001 ft of the segment. Its area is added once for
                                    // each segment it matches.
                                    if (line.Distance(centerXYZ) < 0.0001)
                                    {
                                        // distanceStart, measured from the segment start to p4,
                                        // orders the openings along the segment.
                                        double distanceStart = xx.DistanceTo(otv.p4);
                                        otv.distanceStart = distanceStart;
                                        openingsArea = openingsArea + otv.plocha;
                                        vybraneOtvoryBoundaryLine.Add(otv);
                                    }
                                }

                                if (vybraneOtvoryBoundaryLine.Count > 0)
                                {
                                    XYZ start = new XYZ();
                                    XYZ start1 = new XYZ();
                                    XYZ p1 = new XYZ();
                                    XYZ p2 = new XYZ();
                                    XYZ p3 = new XYZ();
                                    XYZ p4 = new XYZ();
                                    XYZ poc = new XYZ();
                                    int i = 0;
                                    // In order along the segment, the boundary runs from the
                                    // segment start, or from the previous opening's far corner
                                    // (poc), to the near front corner. It then goes back to the
                                    // near back corner, across the back, and forward to the far
                                    // front corner, which becomes poc.
                                    foreach (NalezenyOtvor otv in vybraneOtvoryBoundaryLine.OrderBy(p => p.distanceStart))
                                    {
                                        Element e = document.GetElement(otv.otvorElementID);
                                        // Tags the opening's element with the room id through
                                        // RWData.
                                        RWData.StoreDataInModelCurve(room.Id, e);

                                        double zbyva = 0;
                                        double distanceP1 = xx.DistanceTo(otv.p1);
                                        double distanceP4 = xx.DistanceTo(otv.p4);
                                        // The front corner nearer the segment start becomes start,
                                        // and the other becomes p3. p1 and p2 are renamed to the
                                        // back corners behind start and behind p3, so the detour
                                        // is drawn the same way whichever jamb is nearer.
                                        if (distanceP1 < distanceP4)
                                        {
                                            start = otv.p1;
                                            p3 = otv.p4;
                                            p1 = otv.p3;
                                            p2 = otv.p2;
                                        }
                                        else
                                        {
                                            start = otv.p4;
                                            p3 = otv.p1;
                                            p1 = otv.p2;
                                            p2 = otv.p3;
                                        }
                                        red.Add(start);

                                        if (i == 0)
                                        {
                                            // Every point is flattened to the segment's Z, so all
                                            // pieces lie in one plane.
                                            start1 = new XYZ(start.X, start.Y, xx.Z);
                                            zbyva = xx.DistanceTo(start1);
                                            // 1 / 304.8 is 1 mm in feet. Pieces shorter than
                                            // that are skipped, because Line.CreateBound rejects
                                            // curves that are too short.
                                            if (zbyva > 1 / 304.8)
                                            {
                                                Line a1 = Line.CreateBound(xx, start1);
                                                curveArray.Append(a1);
                                            }

                                        }
                                        else
                                        {
                                            start1 = new XYZ(start.X, start.Y, xx.Z);
                                            zbyva = poc.DistanceTo(start1);
                                            if (zbyva > 1 / 304.8)
                                            {
                                                Line a1 = Line.CreateBound(poc, start1);
                                                curveArray.Append(a1);
                                            }
                                        }

                                        start1 = new XYZ(start.X, start.Y, xx.Z);
                                        p4 = new XYZ(p1.X, p1.Y, xx.Z);
                                        zbyva = p4.DistanceTo(start1);
                                        if (zbyva > 1 / 304.8)
                                        {
                                            Line a1 = Line.CreateBound(start1, p4);
                                            curveArray.Append(a1);
                                        }

                                        start1 = new XYZ(p1.X, p1.Y, xx.Z);
                                        p4 = new XYZ(p2.X, p2.Y, xx.Z);
                                        zbyva = p4.DistanceTo(start1);
                                        if (zbyva > 1 / 304.8)
                                        {
                                            Line a1 = Line.CreateBound(start1, p4);
                                            curveArray.Append(a1);
                                        }

                                        start1 = new XYZ(p2.X, p2.Y, xx.Z);
                                        p4 = new XYZ(p3.X, p3.Y, xx.Z);
                                        zbyva = p4.DistanceTo(start1);
                                        if (zbyva > 1 / 304.8)
                                        {
                                            Line a1 = Line.CreateBound(start1, p4);
                                            curveArray.Append(a1);
                                        }
                                        poc = new XYZ(p3.X, p3.Y, xx.Z);

                                        i++;
                                    }

                                    // The closing piece runs from the last opening's far corner to
                                    // the segment end.
                                    double zbyva1 = poc.DistanceTo(yy);
                                    if (zbyva1 > 1 / 304.8)
                                    {
                                        Line a1 = Line.CreateBound(poc, yy);
                                        curveArray.Append(a1);
                                    }
                                }
                                else
                                {
                                    // A segment with no opening on it is copied as a single line,
                                    // if it is longer than 1 mm.
                                    double zbyva1 = xx.DistanceTo(yy);
                                    if (zbyva1 > 1 / 304.8)
                                    {
                                        Line a1 = Line.CreateBound(xx, yy);
                                        curveArray.Append(a1);

                                    }
                                }

                            }
                        }
                    }
                }
            }


            // The room's location point later places the new area, so the room must have a
            // LocationPoint.
            XYZ roomPoint = (room.Location as LocationPoint).Point;
            UV ptt1 = new UV(roomPoint.X, roomPoint.Y);

            Level level = room.Level;
            var viewPlanFilter = new ElementClassFilter(typeof(ViewPlan));
            // The area plan used is the first one with the same name as the current view. If there
            // is none, a new area plan is created on the room's level.
            var viewPlanCollector = new FilteredElementCollector(document);

            // Všechny viewPlany zobrazeny v seznamu
            List<ViewPlan> allViewPlans = viewPlanCollector.WherePasses(viewPlanFilter)
                      .ToElements()
                      .OfType<ViewPlan>().ToList()
                      .Where(p => p.ViewType == ViewType.AreaPlan && p.Name == view.Name).ToList();



            // a vytvoření viewPlan podle jména ouname


            ViewPlan areaPlan = null;
            if (allViewPlans.Count == 0)
            {
                ViewFamilyType newType1 = new FilteredElementCollector(document)
                    .OfClass(typeof(ViewFamilyType))
                    .Cast<ViewFamilyType>()
                    .FirstOrDefault(x => ViewFamily.AreaPlan == x.ViewFamily);
                if (newType1 == null)
                {
                    System.Windows.Forms.MessageBox.Show("Family for area is not loaded. Load it first please.");
                }

                areaPlan = ViewPlan.Create(document, newType1.Id, level.Id);
            }
            else
            {
                areaPlan = allViewPlans[0];
            }


            // Clears this room's earlier results: model curves in the area plan tagged with the
            // room's id, and areas anywhere in the document tagged the same way.
            var curveFilter = new ElementClassFilter(typeof(CurveElement));
            var curveCollector = new FilteredElementCollector(document, areaPlan.Id);

            List<ModelCurve> curveElementList = curveCollector.WherePasses(curveFilter)
                      .ToElements()
                      .OfType<ModelCurve>().ToList();

            foreach (ModelCurve ml in curveElementList)
            {
                ElementId roomId = RWData.ReadModelCurve(ml);
                if (roomId != null)
                {
                    if (roomId.IntegerValue == room.Id.IntegerValue)
                    {
                        document.Delete(ml.Id);
                    }
                }
            }

            var areaFilter = new ElementClassFilter(typeof(SpatialElement));
            var areaCollector = new FilteredElementCollector(document);

            List<Area> areaElementList = areaCollector.WherePasses(areaFilter)
                      .ToElements()
                      .OfType<Area>().ToList();

            foreach (Area cur in areaElementList)
            {
                ElementId roomId = RWData.ReadModelCurve(cur);
                if (roomId != null)
                {
                    if (roomId.IntegerValue == room.Id.IntegerValue)
                    {
                        document.Delete(cur.Id);
                    }
                }
            }


            // Each boundary curve becomes an area boundary line on the plan's sketch plane. It is
            // tagged with the room id so the next run can find and delete it.
            foreach (Curve cur in curveArray)
            {
                ModelCurve boundaryLine = document.Create.NewAreaBoundaryLine(areaPlan.SketchPlane, cur, areaPlan);
                RWData.StoreDataInModelCurve(room.Id, boundaryLine);
            }

            // The area is placed at the room's location point, and it takes the room's number and
            // name.
            Area area = document.Create.NewArea(areaPlan, ptt1);
            area.get_Parameter(BuiltInParameter.ROOM_NUMBER).Set(room.get_Parameter(BuiltInParameter.ROOM_NUMBER).AsString());
            area.get_Parameter(BuiltInParameter.ROOM_NAME).Set(room.get_Parameter(BuiltInParameter.ROOM_NAME).AsString());

            if (area != null)
            {
                RWData.StoreDataInModelCurve(room.Id, area);
                RWData.StoreAreaInRoom(room.Area, room);
            }


            // The RoomUpdater's triggers are removed before these writes and commit. Afterwards
            // they are added back for changes to, and deletions of, spatial and curve elements.
            RoomUpdater updater = new RoomUpdater(document.Application.ActiveAddInId);
            UpdaterRegistry.RemoveAllTriggers(updater.GetUpdaterId());

            string stringCelkovaPlocha = LocalizationManager.GetString("Plocha Celkova plocha", WelneVia.Application.currentCulture);
            Parameter paramCelkovaPlocha = getRoomParameter(room, stringCelkovaPlocha, ParameterType.Area, document);
            // openingsArea is in m². 10.7639… is 1 / 0.3048², the square feet in a square metre,
            // so the opening area is converted to internal units before room.Area is added. 0.27
            // m² becomes 2.906 ft², so a 200 ft² room gives 202.906 ft².
            double roomArea = openingsArea * 10.763910416709722 + room.Area;
            // Rounded to three decimals, still in square feet.
            double finalRoomArea = Math.Round(roomArea, 3);

            stringVlajkaVyhodnoceno = LocalizationManager.GetString("Plocha Plocha spocitana", WelneVia.Application.currentCulture);
            // Looked up again because the first lookup's transaction was rolled back, which may
            // have undone a new binding.
            paramVlajkaVyhodnoceno = getRoomParameter(room, stringVlajkaVyhodnoceno, ParameterType.Text, document);


            // Stores on the room the near front corner of each opening cut into the boundary, as
            // collected in red.
            RWData.StoreDataInRoom(red, room);

            paramCelkovaPlocha.Set(finalRoomArea);
            // "Ano" (in the current culture, as the check at the start reads it) marks the room as
            // calculated, which makes the next run ask before recalculating.
            paramVlajkaVyhodnoceno.Set(LocalizationManager.GetString("Ano", WelneVia.Application.currentCulture));

            transaction.Commit();

            var classFilter = new ElementClassFilter(typeof(SpatialElement));
            var classFilter1 = new ElementClassFilter(typeof(CurveElement));
            var orfilter = new LogicalOrFilter(classFilter, classFilter1);
            UpdaterRegistry.AddTrigger(updater.GetUpdaterId(), document, orfilter, Element.GetChangeTypeAny());
            UpdaterRegistry.AddTrigger(updater.GetUpdaterId(), document, orfilter, Element.GetChangeTypeElementDeletion());

            return Result.Succeeded;
        }

        /// <summary>
        /// Raised by the dialog's onClose. It makes Calculate stop after the dialog without
        /// writing.
        /// </summary>
        void f_onClose(object sender, System.EventArgs e)
        {
            pokracovat = false;
        }

        /// <summary>
        /// Adds a red (255, 0, 0) "Hranice mistnosti" subcategory under Lines when no subcategory
        /// has exactly that name. It opens its own transaction, so it must be called while none is
        /// open.
        /// </summary>
        public void createNewStyle()
        {
            Category linesCategory = document.Settings.Categories[BuiltInCategory.OST_Lines];
            int i = linesCategory.SubCategories.OfType<Category>().Where(p => p.Name == "Hranice mistnosti").Count();


            if (i == 0)
            {

                Transaction transaction = new Transaction(document, "a");
                transaction.Start();

                Category cat2;
                cat2 = document.Settings.Categories.NewSubcategory(linesCategory, "Hranice mistnosti");
                cat2.LineColor = new Color(255, 00, 00);

                transaction.Commit();
            }

        }

        /// <summary>
        /// This returns the room parameter by name. If it is missing, a shared parameter of type pt
        /// is added to the "RaldeRio" group of the add-in's shared parameter file and bound to Rooms
        /// as an instance parameter. It must run inside an open transaction.
        /// </summary>
        public static Parameter getRoomParameter(Room room, string paramName, ParameterType pt, Document document)
        {
            Parameter parameter = room.get_Parameter(paramName);
            if (parameter == null)
            {
                // parametru nebyl nalezen - pridani sdileneho parametru

                string parameterFile = WelneVia.Application.ButtonIconsFolder + @"\WelneViaSharedParameters.txt";
                // Points Revit's shared parameter file setting at the add-in's file. The setting
                // stays changed on the application after the call.
                document.Application.SharedParametersFilename = parameterFile;

                DefinitionFile definitionFile = document.Application.OpenSharedParameterFile();
                DefinitionGroups dfgs = definitionFile.Groups;

                // The group and the definition are each reused by name or else created. An
                // existing definition keeps its own type, whatever pt is.
                List<DefinitionGroup> gg = dfgs.OfType<DefinitionGroup>().Where(p => p.Name == "RaldeRio").ToList();
                DefinitionGroup dfg = null;
                if (gg.Count == 0)
                {
                    dfg = dfgs.Create("RaldeRio");
                }
                else
                {
                    dfg = gg.First();
                }



                List<Definition> dfs = dfg.Definitions.OfType<Definition>().Where(p => p.Name == paramName).ToList();
                Definition df = null;
                if (dfs.Count == 0)
                {
                    df = dfg.Definitions.Create(paramName, pt);
                }
                else
                {
                    df = dfs.First();
                }

                // nastaveni kategorií pro sdilene parametry (kategorie Místnosti)
                CategorySet categorySet = document.Application.Create.NewCategorySet();
                Category cat = document.Settings.Categories[BuiltInCategory.OST_Rooms];
                categorySet.Insert(cat);

                // vytvoření nové vazby podle setu kategorii
                InstanceBinding ins = document.Application.Create.NewInstanceBinding(categorySet);
                BindingMap bm = document.ParameterBindings;

                // After the binding is inserted, the parameter is read from the room again by
                // name.
                bm.Insert(df, ins, BuiltInParameterGroup.PG_GEOMETRY);

                // opetovne ziskani parametru
                parameter = room.get_Parameter(paramName);
            }

            return parameter;
        }

        void f_onSelect(object sender, System.EventArgs e)
        {
            // Keeps a reference to the dialog's own list of chosen openings.
            vybranyotvor = ((SelectOpenings)sender).vybranyotvor;
        }

        /// <summary>
        /// Search all walls around the room
        /// </summary>
        /// <param name="room"></param>
        /// <returns></returns>
        private List<int> getWallsRoom(Room room)
        {
            // Collects distinct integer ids of the walls hosting any boundary subface of any face
            // of the room's calculated solid. Returns null when the calculation throws or gives no
            // result, and an empty list when no wall bounds the room.
            List<int> ElementIDs = new List<int>();

            // vytvoření kalkulátoru s dokumentem
            SpatialElementGeometryCalculator calculator =
                new SpatialElementGeometryCalculator(document);
            // filtr pro filtrování výsledků(stěny)
            ElementCategoryFilter ecf =
                 new ElementCategoryFilter(BuiltInCategory.OST_Walls);

            // ukázat prvky
            uidoc.ShowElements(room);

            // získání geometrie pro prvek
            SpatialElementGeometryResults results = null;
            try
            {
                results = calculator.CalculateSpatialElementGeometry(room);
            }
            catch
            {
                return null;
            }


            if (results == null)
            {
                return null;
            }
            Solid ds0 = results.GetGeometry();


            // projít všemi stěnami pro danný prvek
            foreach (Face f in ds0.Faces)
            {
                var sub = results.GetBoundaryFaceInfo(f);

                foreach (SpatialElementBoundarySubface subface in sub)
                {
                    LinkElementId id1 = subface.SpatialBoundaryElement;
                    // HostElementId is the id of the boundary element in this document.
                    ElementId id = id1.HostElementId;

                    Element ele = document.GetElement(id);

                    if (ele is Wall)
                    {
                        // pokud neexistuje - continue;
                        if (id == ElementId.InvalidElementId)
                        {
                            continue;
                        }

                        // musi byt stena
                        if (ecf.PassesFilter(document, id) == false)
                        {
                            continue;
                        }

                        // mame v tomto bode jistotu, ze je to stena
                        if (!ElementIDs.Contains(id.IntegerValue))
                        {
                            ElementIDs.Add(id.IntegerValue);
                        }
                    }
                }
            }

            return ElementIDs;
        }

    }
}
