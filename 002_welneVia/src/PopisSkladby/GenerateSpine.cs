/*
 * Draws a layer legend for a wall, floor, ceiling or roof picked in a Revit view, then stores
 * where it came from. The constructor gathers the element's compound-structure layers and, for
 * walls and floors, the layers of elements stacked against it along the view's up direction, found
 * by the recursive getTouchingElementStructure. One row per layer is drawn: a material name, a
 * tick and, on the first row, a leader to the picked point, with a right-aligned thickness column.
 * Everything goes into one detail group whose extensible-storage entity records the picked point,
 * the element, the leader and every element described. Any earlier group passed in is then
 * removed.
 */
namespace PopisSkladby
{
    using Autodesk.Revit.DB;
    using Autodesk.Revit.UI;
    using Microsoft.Win32;
    using WelneVia;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;

    public class GenerateSpine
    {
        /// <summary>
        /// Given to NewTextNote as the width argument; each note's Width is then set again from
        /// rowHeight.
        /// </summary>
        private double lineWidth;

        /// <summary>
        /// Ids of the picked element and every element already added to the legend; shared with
        /// getTouchingElementStructure, which reads it to skip visited elements and appends to it,
        /// so it must be reset before that call.
        /// </summary>
        public static List<int> touchingElements;

        /// <summary>
        /// Builds the whole legend inside the caller's transaction; grToDelete, when not null, is
        /// the legend this one replaces.
        /// </summary>
        public GenerateSpine(XYZ origin, Element pElem, Document document, View view, List<Group> allgroups, Group grToDelete)
        {
            this.lineWidth = 10.5;
            // Stays null when the element is none of the handled kinds or reading layers fails,
            // and then nothing is drawn.
            List<CompoundStructureLayer> source = null;
            try
            {
                if (pElem is Floor)
                {
                    source = (from p in (pElem as Floor).FloorType.GetCompoundStructure().GetLayers()
                              select p).ToList<CompoundStructureLayer>();
                    // Seeding the list with the picked element keeps the touching search from
                    // adding it again.
                    touchingElements = new List<int>();
                    touchingElements.Add(pElem.Id.IntegerValue);
                    source.AddRange(getTouchingElementStructure(document, view, pElem, origin));
                }
                if (pElem is Wall)
                {
                    source = (from p in (pElem as Wall).WallType.GetCompoundStructure().GetLayers()
                              select p).ToList<CompoundStructureLayer>();
                    touchingElements = new List<int>();
                    touchingElements.Add(pElem.Id.IntegerValue);
                    source.AddRange(getTouchingElementStructure(document, view, pElem, origin));
                }
                // Roofs get only their own layers; no touching search is made for them.
                if (pElem is RoofBase)
                {
                    source = (from p in (pElem as RoofBase).RoofType.GetCompoundStructure().GetLayers()
                              select p).ToList<CompoundStructureLayer>();
                    touchingElements = new List<int>();
                    touchingElements.Add(pElem.Id.IntegerValue);
                }
                // A Floor also passes this test, so for floors this branch runs as well and its
                // result replaces the one built above.
                if (pElem is CeilingAndFloor)
                {
                    CeilingAndFloor floor = pElem as CeilingAndFloor;
                    HostObjAttributes hostObjAttributes = document.GetElement(floor.GetTypeId()) as HostObjAttributes;
                    source = (from p in hostObjAttributes.GetCompoundStructure().GetLayers()
                              select p).ToList<CompoundStructureLayer>();
                    touchingElements = new List<int>();
                    touchingElements.Add(pElem.Id.IntegerValue);
                    source.AddRange(getTouchingElementStructure(document, view, pElem, origin));
                }
            }
            catch
            {
                // Any exception while reading layers shows this message, and the constructor goes
                // on with whatever source holds at that point.
                TaskDialog taskDialog = new TaskDialog(Application.LocalizationManager.GetString("Popis skladby DialogHeadLine", Application.currentCulture));
                taskDialog.TitleAutoPrefix = false;
                taskDialog.MainInstruction = Application.LocalizationManager.GetString("Popis skladby Msg3", Application.currentCulture);
                taskDialog.CommonButtons = TaskDialogCommonButtons.Ok;
                taskDialog.DefaultButton = TaskDialogResult.Ok;
                taskDialog.Show();
            }
            // Row spacing scales with the view so the legend keeps one size on paper; at scale 50
            // a row is 0.5 model units.
            double rowHeight = 0.01 * view.Scale;
            ElementClassFilter filter = new ElementClassFilter(typeof(TextNoteType));
            FilteredElementCollector filteredElementCollector = new FilteredElementCollector(document);
            // The text type is reused only when exactly one type carries this name.
            List<TextNoteType> arialTypes = (from p in filteredElementCollector.WherePasses(filter).OfType<TextNoteType>().ToList<TextNoteType>()
                                       where p.Name == "CS_Arial_2mm"
                                       select p).ToList<TextNoteType>();
            TextNoteType textNoteType = null;
            if (arialTypes.Count == 1)
            {
                textNoteType = arialTypes[0];
            }
            else
            {
                // Otherwise the first text type in the document is copied under that name and
                // restyled.
                TextNoteType firstTextNoteType = (from p in filteredElementCollector.WherePasses(filter).OfType<TextNoteType>()
                                              select p).First<TextNoteType>();
                if (firstTextNoteType != null)
                {
                    textNoteType = (firstTextNoteType.Duplicate("CS_Arial_2mm") as TextNoteType);
                    textNoteType.get_Parameter(BuiltInParameter.TEXT_SIZE).Set(0.006561679790026247);
                    textNoteType.get_Parameter(BuiltInParameter.TEXT_BACKGROUND).Set(0);
                    textNoteType.get_Parameter(BuiltInParameter.TEXT_BOX_VISIBILITY).Set(0);
                    textNoteType.get_Parameter(BuiltInParameter.LEADER_OFFSET_SHEET).Set(0);
                    List<Parameter> matchingParameters = (from p in from p in textNoteType.Parameters.OfType<Parameter>()
                                             where p.Id == new ElementId(-1006304)
                                             select p
                                             select p).ToList<Parameter>();
                    // The parameter with that id is set only when exactly one is found on the
                    // type.
                    if (matchingParameters.Count == 1)
                    {
                        matchingParameters[0].Set(0);
                    }
                }
            }
            List<ElementId> groupMembers = new List<ElementId>();
            List<XYZ> rowPoints = new List<XYZ>();
            int rowIndex = 0;
            RegistryKey currentUser = Registry.CurrentUser;
            // CreateSubKey opens the key, creating it when absent, so the reads below fall back to
            // their defaults.
            RegistryKey registryKey = currentUser.CreateSubKey("Software\\RaldeRio WelneVia");
            string pattern = registryKey.GetValue("Structure_Pattern", "(.*) \\d+ mm").ToString();
            string replacement = registryKey.GetValue("Structure_ReplaceWith", "$1").ToString();
            // bool.Parse accepts only "True" or "False" text, in any letter case.
            bool useRegEx = bool.Parse(registryKey.GetValue("Structure_UseRegEx", "False").ToString());
            if (source != null)
            {
                ElementId leaderId = null;
                // The first row sits (layers + 5) rows above the picked point and one row to its
                // right; with 3 layers and a row of 0.5 that is 4.0 up and 0.5 right.
                XYZ rowPoint = origin.Add(view.UpDirection.Multiply((source.Count + 1 + 4) * rowHeight).Add(view.RightDirection.Multiply(1.0 * rowHeight)));
                foreach (CompoundStructureLayer layer in source)
                {
                    Material material = document.GetElement(layer.MaterialId) as Material;
                    string materialName = Application.LocalizationManager.GetString("Popis skladby Msg4", Application.currentCulture);
                    if (material != null)
                    {
                        materialName = material.Name;
                        if (useRegEx)
                        {
                            // With the default pattern and replacement a name such as "Brick 300
                            // mm" becomes "Brick".
                            System.Text.RegularExpressions.Regex regex = new System.Text.RegularExpressions.Regex(pattern);
                            materialName = regex.Replace(materialName, replacement);
                        }
                    }
                    TextNote textNote = document.Create.NewTextNote(view, rowPoint, view.RightDirection, view.UpDirection, lineWidth, TextAlignFlags.TEF_ALIGN_LEFT, materialName);
                    textNote.Width = 15.0 * rowHeight;
                    textNote.TextNoteType = textNoteType;
                    groupMembers.Add(textNote.Id);
                    // A one-row tick running left from half a row below the row point; the leader
                    // starts at its left end.
                    Autodesk.Revit.DB.Line tickLine = Autodesk.Revit.DB.Line.CreateBound(rowPoint.Subtract(view.UpDirection.Multiply(0.5 * rowHeight)), rowPoint.Subtract(view.RightDirection.Multiply(1.0 * rowHeight)).Subtract(view.UpDirection.Multiply(0.5 * rowHeight)));
                    DetailCurve detailCurve = document.Create.NewDetailCurve(view, tickLine);
                    groupMembers.Add(detailCurve.Id);
                    // Only the first row draws the leader to the picked point, and its id is kept
                    // for the stored entity.
                    if (rowIndex == 0)
                    {
                        Autodesk.Revit.DB.Line leaderLine = Autodesk.Revit.DB.Line.CreateBound(rowPoint.Subtract(view.RightDirection.Multiply(1.0 * rowHeight)).Subtract(view.UpDirection.Multiply(0.5 * rowHeight)), origin);
                        DetailCurve leaderCurve = document.Create.NewDetailCurve(view, leaderLine);
                        leaderId = leaderCurve.Id;
                        groupMembers.Add(leaderCurve.Id);
                    }
                    rowPoints.Add(rowPoint);
                    // A note whose height exceeds 0.02 has wrapped, so the next row moves down two
                    // rows instead of one.
                    if (textNote.Height > 0.02)
                    {
                        rowPoint = rowPoint.Subtract(view.UpDirection.Multiply(2.0 * rowHeight));
                    }
                    else
                    {
                        rowPoint = rowPoint.Subtract(view.UpDirection.Multiply(1.0 * rowHeight));
                    }
                    rowIndex++;
                }
                // The thickness column is left out when Application.isDemo is set.
                if (!Application.isDemo)
                {
                    rowIndex = 0;
                    foreach (CompoundStructureLayer layer in source)
                    {
                        string unit = Utils.getUnit(layer.Width);
                        // rowPoints holds one point per layer in the same order, so each thickness
                        // lines up with its name 18 rows to the right.
                        TextNote textNote = document.Create.NewTextNote(view, rowPoints[rowIndex].Add(view.RightDirection.Multiply(18.0 * rowHeight)), view.RightDirection, view.UpDirection, lineWidth, TextAlignFlags.TEF_ALIGN_RIGHT, unit);
                        textNote.Width = 7.0 * rowHeight;
                        textNote.TextNoteType = textNoteType;
                        groupMembers.Add(textNote.Id);
                        rowIndex++;
                    }
                }
                // If group creation fails, the error goes on to the command, so no other group
                // is taken for the label.
                Group group = document.Create.NewGroup(groupMembers);
                if (group != null)
                {
                    // The group type name includes the element and view names. Type names must be
                    // unique, so a further label of that element type in that view gets a number,
                    // e.g. "CS Popis Skladby - Brick 300 - Level 1 (2)".
                    group.GroupType.Name = FreeGroupTypeName(document, "CS Popis Skladby - " + pElem.Name + " - " + view.Name);
                    StoreDataInGroup(group, origin, pElem.Id, leaderId, touchingElements);
                }
                // The old legend is removed only after the new one is built; ungrouping first lets
                // its members and then its group type be deleted.
                if (grToDelete != null)
                {
                    ElementId typeId = grToDelete.GetTypeId();
                    ICollection<ElementId> elementIds = grToDelete.UngroupMembers();
                    document.Delete(elementIds);
                    document.Delete(typeId);
                }
            }
        }

        /// <summary>
        /// The name, or, when a group type already holds it, the name with the first free number.
        /// </summary>
        public static string FreeGroupTypeName(Document document, string name)
        {
            string free = name;
            // The collector runs again on each pass; if "X" and "X (2)" exist, the loop ends with
            // "X (3)".
            for (int n = 2; new FilteredElementCollector(document).OfClass(typeof(GroupType)).Any(p => p.Name == free); n++)
            {
                free = name + " (" + n + ")";
            }
            return free;
        }

        public static void StoreDataInGroup(Group grp, XYZ dataToStore, ElementId eID, ElementId touchingCurve, List<int> touchingElements)
        {
            // A schema already loaded under this name is reused, so entities written before stay
            // readable.
            List<Autodesk.Revit.DB.ExtensibleStorage.Schema> schemas = (from p in Autodesk.Revit.DB.ExtensibleStorage.Schema.ListSchemas()
                                                                     where p.SchemaName == "CS_Spine_ver3"
                                                                     select p).ToList<Autodesk.Revit.DB.ExtensibleStorage.Schema>();
            Autodesk.Revit.DB.ExtensibleStorage.Schema schema = null;
            if (schemas.Count == 0)
            {
                // A new schema gets a random GUID and is limited to the vendor id set below for
                // reading and writing.
                Autodesk.Revit.DB.ExtensibleStorage.SchemaBuilder schemaBuilder = new Autodesk.Revit.DB.ExtensibleStorage.SchemaBuilder(Guid.NewGuid());
                schemaBuilder.SetReadAccessLevel(Autodesk.Revit.DB.ExtensibleStorage.AccessLevel.Vendor);
                schemaBuilder.SetWriteAccessLevel(Autodesk.Revit.DB.ExtensibleStorage.AccessLevel.Vendor);
                schemaBuilder.SetVendorId("BRIVEREN");
                Autodesk.Revit.DB.ExtensibleStorage.FieldBuilder fieldBuilder = schemaBuilder.AddSimpleField("StartLocation", typeof(XYZ));
                fieldBuilder.SetUnitType(UnitType.UT_Custom);
                fieldBuilder.SetDocumentation("A stored location value representing a start of popis.");
                fieldBuilder = schemaBuilder.AddSimpleField("ElementID", typeof(int));
                fieldBuilder.SetDocumentation("A stored ElementID integer representing a described element.");
                fieldBuilder = schemaBuilder.AddSimpleField("touchingCurveID", typeof(ElementId));
                fieldBuilder.SetDocumentation("A stored ElementID representing a touching Curve.");
                fieldBuilder = schemaBuilder.AddSimpleField("touchingElementsID", typeof(string));
                fieldBuilder.SetDocumentation("Touching elements and the clicked element");
                schemaBuilder.SetSchemaName("CS_Spine_ver3");
                schema = schemaBuilder.Finish();
            }
            else
            {
                schema = schemas[0];
            }
            Autodesk.Revit.DB.ExtensibleStorage.Entity entity = new Autodesk.Revit.DB.ExtensibleStorage.Entity(schema);
            Autodesk.Revit.DB.ExtensibleStorage.Field field = schema.GetField("StartLocation");
            entity.Set(field, dataToStore, DisplayUnitType.DUT_CUSTOM);
            entity.Set(schema.GetField("ElementID"), eID.IntegerValue, DisplayUnitType.DUT_CUSTOM);
            entity.Set(schema.GetField("touchingCurveID"), touchingCurve, DisplayUnitType.DUT_CUSTOM);
            // The id list is stored as one string produced by Code.Encode64.
            string data = Code.Encode64(touchingElements);
            entity.Set(schema.GetField("touchingElementsID"), data, DisplayUnitType.DUT_CUSTOM);
            // Setting the entity on the group keeps the legend's source data with the group
            // itself.
            grp.SetEntity(entity);
        }

        /// <summary>
        /// Returns the layers of every element found stacked above or below pElem, and then their
        /// neighbours in turn, in the order found; each one found is added to touchingElements.
        /// </summary>
        public static List<CompoundStructureLayer> getTouchingElementStructure(Document document, View view, Element pElem, XYZ origin)
        {
            List<CompoundStructureLayer> layers = new List<CompoundStructureLayer>();
            // The search box reaches 5 units each way along the view's up direction from the
            // picked point.
            XYZ minPoint = origin.Subtract(view.UpDirection.Multiply(5.0));
            XYZ maxPoint = origin.Add(view.UpDirection.Multiply(5.0));
            Outline outline = new Outline(minPoint, maxPoint);
            FilteredElementCollector filteredElementCollector = new FilteredElementCollector(document, view.Id);
            // Floors and ceilings look only for other CeilingAndFloor elements, walls only for
            // walls, pElem always excluded; the collector keeps only elements in this view.
            if (pElem is Floor || pElem is CeilingAndFloor)
            {
                BoundingBoxIntersectsFilter floorBoxFilter = new BoundingBoxIntersectsFilter(outline);
                ElementClassFilter floorClassFilter = new ElementClassFilter(typeof(CeilingAndFloor));
                LogicalAndFilter floorFilter = new LogicalAndFilter(floorBoxFilter, floorClassFilter);
                filteredElementCollector.Excluding(new List<ElementId>
                {
            pElem.Id
                }).WherePasses(floorFilter);
            }
            if (pElem is Wall)
            {
                BoundingBoxIntersectsFilter wallBoxFilter = new BoundingBoxIntersectsFilter(outline);
                ElementClassFilter wallClassFilter = new ElementClassFilter(typeof(Wall));
                LogicalAndFilter wallFilter = new LogicalAndFilter(wallBoxFilter, wallClassFilter);
                filteredElementCollector.Excluding(new List<ElementId>
                {
            pElem.Id
                }).WherePasses(wallFilter);
            }
            // Adding UpDirection to a corner changes just the coordinates it points along, and the
            // last one changed wins; with up (0,0,1) and Min (1,2,3) only Z moves, so bottom is 3.
            double bottom = 0.0;
            double top = 0.0;
            BoundingBoxXYZ box = pElem.get_BoundingBox(view);
            XYZ shifted = box.Min.Add(view.UpDirection);
            if (!shifted.X.Equals(box.Min.X))
            {
                bottom = box.Min.X;
            }
            if (!shifted.Y.Equals(box.Min.Y))
            {
                bottom = box.Min.Y;
            }
            if (!shifted.Z.Equals(box.Min.Z))
            {
                bottom = box.Min.Z;
            }
            shifted = box.Max.Add(view.UpDirection);
            if (!shifted.X.Equals(box.Max.X))
            {
                top = box.Max.X;
            }
            if (!shifted.Y.Equals(box.Max.Y))
            {
                top = box.Max.Y;
            }
            if (!shifted.Z.Equals(box.Max.Z))
            {
                top = box.Max.Z;
            }
            // Elements already in touchingElements are skipped, and any that have no box in the
            // view are passed over.
            foreach (Element item in filteredElementCollector)
            {
                if (!touchingElements.Contains(item.Id.IntegerValue))
                {
                    BoundingBoxXYZ otherBox = item.get_BoundingBox(view);
                    if (otherBox != null)
                    {
                        double otherTop = 0.0;
                        double otherBottom = 0.0;
                        shifted = otherBox.Max.Add(view.UpDirection);
                        if (!shifted.X.Equals(otherBox.Max.X))
                        {
                            otherTop = otherBox.Max.X;
                        }
                        if (!shifted.Y.Equals(otherBox.Max.Y))
                        {
                            otherTop = otherBox.Max.Y;
                        }
                        if (!shifted.Z.Equals(otherBox.Max.Z))
                        {
                            otherTop = otherBox.Max.Z;
                        }
                        shifted = otherBox.Min.Add(view.UpDirection);
                        if (!shifted.X.Equals(otherBox.Min.X))
                        {
                            otherBottom = otherBox.Min.X;
                        }
                        if (!shifted.Y.Equals(otherBox.Min.Y))
                        {
                            otherBottom = otherBox.Min.Y;
                        }
                        if (!shifted.Z.Equals(otherBox.Min.Z))
                        {
                            otherBottom = otherBox.Min.Z;
                        }
                        // An element touches when its top meets this bottom or its bottom meets
                        // this top, as judged by Utils.IsEqual.
                        if (Utils.IsEqual(otherTop, bottom) || Utils.IsEqual(otherBottom, top))
                        {
                            if (item is CeilingAndFloor)
                            {
                                CeilingAndFloor floor = item as CeilingAndFloor;
                                HostObjAttributes hostObjAttributes = document.GetElement(floor.GetTypeId()) as HostObjAttributes;
                                layers.AddRange((from p in hostObjAttributes.GetCompoundStructure().GetLayers()
                                               select p).ToList<CompoundStructureLayer>());
                            }
                            if (item is Wall)
                            {
                                layers.AddRange((from p in (item as Wall).WallType.GetCompoundStructure().GetLayers()
                                               select p).ToList<CompoundStructureLayer>());
                            }
                            // Recording the element before recursing keeps the search from coming
                            // back to it or to pElem.
                            touchingElements.Add(item.Id.IntegerValue);
                            layers.AddRange(getTouchingElementStructure(document, view, item, origin));
                        }
                    }
                }
            }
            return layers;
        }
    }
}
