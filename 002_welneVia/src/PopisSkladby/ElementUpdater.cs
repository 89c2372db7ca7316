/*
 * Keeps the construction-layer labels, drawn as detail groups, in step with the walls, floors,
 * roofs and ceilings they describe whenever Revit reports changes. Execute first finds every group
 * that carries an entity of the CS_Spine_ver3 schema. It then handles deletions: a label whose
 * host is gone is either deleted or handed to the next element in its stored list. A second pass
 * rebuilds each label whose stored elements were modified, drawing text notes and detail lines for
 * every layer, grouping them, writing the schema data into the new group and removing the old
 * group and its type. Layout spacing follows the owner view's scale, and material-name trimming is
 * read from the current user's registry.
 */
using System;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using System.Linq;
using System.Collections.Generic;
using Application = WelneVia.Application;
using Regex = System.Text.RegularExpressions.Regex;
using Microsoft.Win32;
using Autodesk.Revit.UI;
using WelneVia;

namespace PopisSkladby
{
    /// <summary>
    /// Revit dynamic model updater. Revit calls Execute inside the transaction that made the
    /// triggering changes, so every deletion and creation here becomes part of that transaction.
    /// </summary>
    class ElementUpdater : IUpdater
    {
        /// <summary>
        /// Returned by GetUpdaterId and set only in the constructor.
        /// </summary>
        private UpdaterId updaterID;

        public ElementUpdater(AddInId id)
        {
            // Revit identifies the updater by the add-in id combined with this fixed GUID, so
            // changing the GUID makes it a separate updater for registration and triggers.
            updaterID = new UpdaterId(id, new Guid("9845D516-B2CF-40E6-83EC-DB5118E9979E"));
        }

        public void Execute(UpdaterData data)
        {
            // Copied into a list because the deletion pass appends new host ids to it, which
            // forces the second pass to rebuild those labels.
            List<ElementId> modEl = data.GetModifiedElementIds().ToList();
            List<ElementId> delEl = data.GetDeletedElementIds().ToList();
            var allSchemas = Schema.ListSchemas();
            // Only the first schema with this name is used below. If none is loaded, Execute does
            // nothing.
            var casuaSchemas = allSchemas.Where(p => p.SchemaName == "CS_Spine_ver3").ToList();
            if (casuaSchemas.Count > 0)
            {
                ElementClassFilter caFilter = new ElementClassFilter(typeof(Group));
                FilteredElementCollector colCaVal = new FilteredElementCollector(data.GetDocument());
                colCaVal.WherePasses(caFilter);
                List<ElementId> elementsWithNeededShema = new List<ElementId>();
                List<Group> allCasuaGroups = new List<Group>();
                // Scans every group in the document, not just the changed ones, because a label
                // has to react to changes in its host elements rather than to changes in itself.
                foreach (Group item in colCaVal)
                {
                    allCasuaGroups.Add(item);
                    Entity ent = item.GetEntity(casuaSchemas[0]);
                    // Ak nemá schémou - nepotrebujem ho
                    if (ent.Schema != null)
                    {
                        elementsWithNeededShema.Add(item.Id);
                    }
                }

                if (delEl.Count > 0)
                {
                    // Zistíme či nebol zmazaný niektorý objekt dotýkajucí sa aktualizovaného spine
                    foreach (ElementId spineGroupId in elementsWithNeededShema)
                    {
                        Group spineGroup = data.GetDocument().GetElement(spineGroupId) as Group;
                        Entity groupEnt = spineGroup.GetEntity(casuaSchemas[0]);
                        // The ElementID field holds the integer id of the label's current host
                        // element.
                        int currentHostedElID = groupEnt.Get<int>(casuaSchemas[0].GetField("ElementID"));
                        ElementId currHosElementID = new ElementId(currentHostedElID);
                        // The stored string goes through Code.Decode64 and is cast with as, so a
                        // result that is not a List<int> becomes null.
                        List<int> touchingElements = Code.Decode64(groupEnt.Get<String>(casuaSchemas[0].GetField("touchingElementsID"))) as List<int>;

                        // Only the deletion of the stored host is handled here. Other deleted ids
                        // stay in the list during this pass.
                        if (delEl.Contains(currHosElementID))
                        {
                            if (touchingElements.Count == 1)
                            {
                                // je to posledný prvok a spine už nemá hostiteľa = odstranim ho
                                data.GetDocument().Delete(spineGroup.Id);
                            }
                            else
                            {
                                // odstanim ho zo zoznamu dotýkajúcich sa prvkov a prevezmem prim vo vztahu s tým ktorý je ďalší v zozname a updatenem touchingElements
                                touchingElements.Remove(currentHostedElID);
                                XYZ currentSpineStartPoint = groupEnt.Get<XYZ>(casuaSchemas[0].GetField("StartLocation"));
                                ElementId leaderLineId = groupEnt.Get<ElementId>(casuaSchemas[0].GetField("touchingCurveID"));
                                // The first remaining entry becomes the new host. For example, the
                                // list [101, 205, 309] with host 101 deleted becomes [205, 309],
                                // and 205 is the new host.
                                ElementId hostingElementId = new ElementId(touchingElements[0]);
                                GenerateSpine.StoreDataInGroup(spineGroup, currentSpineStartPoint, hostingElementId, leaderLineId, touchingElements);
                                // Adding the new host to the modified set makes the second pass
                                // redraw this label around it.
                                modEl.Add(hostingElementId);
                            }
                        }
                    }
                }

                // Walks the same ids again. Groups deleted in the first pass come back null from
                // GetElement and are skipped.
                foreach (ElementId spineGroupId in elementsWithNeededShema)
                {
                    Group spineGroup = data.GetDocument().GetElement(spineGroupId) as Group;
                    if (spineGroup == null)       // element popis skladby had been deleted
                        continue;
                    // The entity is read again, so any values that StoreDataInGroup wrote during
                    // the deletion pass are the ones used here.
                    Entity groupEnt = spineGroup.GetEntity(casuaSchemas[0]);
                    int currentHostedElID = groupEnt.Get<int>(casuaSchemas[0].GetField("ElementID"));
                    ElementId currHosElementID = new ElementId(currentHostedElID);
                    List<int> touchingElements = Code.Decode64(groupEnt.Get<String>(casuaSchemas[0].GetField("touchingElementsID"))) as List<int>;

                    // A rebuild is needed when any element in the stored list is in the modified
                    // set, including hosts added during the deletion pass.
                    Boolean isNeededUpdate = false;
                    foreach (int item in touchingElements)
                    {
                        ElementId ttelId = new ElementId(item);
                        if (modEl.Contains(ttelId))
                        {
                            isNeededUpdate = true;
                        }
                    }

                    if (isNeededUpdate)
                    {
                        // Vytvorenie
                        ElementId typeId = spineGroup.GetTypeId();
                        XYZ currentSpineStartPoint = groupEnt.Get<XYZ>(casuaSchemas[0].GetField("StartLocation"));
                        ElementId leaderLineId = groupEnt.Get<ElementId>(casuaSchemas[0].GetField("touchingCurveID"));

                        // This is the view that owns the detail group. New notes and lines go into
                        // the same view, and its Scale and directions drive the layout.
                        View currView = data.GetDocument().GetElement(spineGroup.OwnerViewId) as View;

                        XYZ lastCreatedPoint = null;
                        // When a leader line id is stored, its end point 1 becomes the anchor for
                        // the new leader. Otherwise the label's start point is used.
                        if (leaderLineId != null)
                        {
                            DetailLine currDL = data.GetDocument().GetElement(leaderLineId) as DetailLine;
                            lastCreatedPoint = currDL.GeometryCurve.GetEndPoint(1);
                        }

                        Element currentHostedElement = data.GetDocument().GetElement(currHosElementID);
                        Document doc = data.GetDocument();
                        Element touchingElement = currentHostedElement;
                        View viewTouchingElementInView = currView;
                        // Size passed to NewTextNote. Each note then gets curTNT as its type.
                        double textThick = 10.5;

                        List<CompoundStructureLayer> touchingElementCSL = null;
                        // Layers come from the element type's compound structure. For floors,
                        // walls and other ceiling/floor hosts, layers from
                        // getTouchingElementStructure at the start point are appended, while a
                        // footprint roof gets only its own layers. GenerateSpine.touchingElements
                        // is a shared static list reset to the host id here, and whatever it holds
                        // afterwards is stored in the new group.
                        try
                        {
                            // The checks are separate ifs. A Floor is also a CeilingAndFloor, so
                            // for floors the later branch replaces the list built here.
                            if (touchingElement is Autodesk.Revit.DB.Floor)
                            {
                                touchingElementCSL = (touchingElement as Autodesk.Revit.DB.Floor).FloorType.GetCompoundStructure().GetLayers().ToList();
                                GenerateSpine.touchingElements = new List<int>();
                                GenerateSpine.touchingElements.Add(touchingElement.Id.IntegerValue);
                                touchingElementCSL.AddRange(GenerateSpine.getTouchingElementStructure(doc, viewTouchingElementInView, touchingElement, currentSpineStartPoint));
                            }
                            if (touchingElement is Autodesk.Revit.DB.Wall)
                            {
                                touchingElementCSL = (touchingElement as Autodesk.Revit.DB.Wall).WallType.GetCompoundStructure().GetLayers().ToList();
                                GenerateSpine.touchingElements = new List<int>();
                                GenerateSpine.touchingElements.Add(touchingElement.Id.IntegerValue);
                                touchingElementCSL.AddRange(GenerateSpine.getTouchingElementStructure(doc, viewTouchingElementInView, touchingElement, currentSpineStartPoint));
                            }
                            if (touchingElement is FootPrintRoof)
                            {
                                touchingElementCSL = (touchingElement as FootPrintRoof).RoofType.GetCompoundStructure().GetLayers().ToList();
                                GenerateSpine.touchingElements = new List<int>();
                                GenerateSpine.touchingElements.Add(touchingElement.Id.IntegerValue);
                            }
                            if (touchingElement is CeilingAndFloor)
                            {
                                CeilingAndFloor cgf = touchingElement as CeilingAndFloor;
                                HostObjAttributes typeCGF = doc.GetElement(cgf.GetTypeId()) as HostObjAttributes;
                                touchingElementCSL = typeCGF.GetCompoundStructure().GetLayers().ToList();
                                GenerateSpine.touchingElements = new List<int>();
                                GenerateSpine.touchingElements.Add(touchingElement.Id.IntegerValue);
                                touchingElementCSL.AddRange(GenerateSpine.getTouchingElementStructure(doc, viewTouchingElementInView, touchingElement, currentSpineStartPoint));
                            }
                        }
                        catch
                        {
                            // Any failure while reading layers only shows a message. If it
                            // happened before the list was assigned, touchingElementCSL stays null
                            // and the label is not rebuilt. Otherwise the rebuild continues with
                            // the layers gathered so far.
                            TaskDialog dialog = new TaskDialog(Application.LocalizationManager.GetString("Popis skladby DialogHeadLine", Application.currentCulture));
                            dialog.TitleAutoPrefix = false;
                            dialog.MainInstruction = Application.LocalizationManager.GetString("Popis skladby Msg3", Application.currentCulture);
                            dialog.CommonButtons = TaskDialogCommonButtons.Ok;
                            dialog.DefaultButton = TaskDialogResult.Ok;
                            dialog.Show();
                        }
                        // One layout step is 0.01 ft on paper multiplied by the view scale, so the
                        // label keeps its printed size. At 1:50 a step is 0.5 ft in the model.
                        double stepForPrior = 0.01 * currView.Scale;

                        // TextNoteTyp
                        ElementClassFilter textNoteTypeclassFilter = new ElementClassFilter(typeof(TextNoteType));
                        FilteredElementCollector colTNT = new FilteredElementCollector(doc);
                        List<TextNoteType> listCS_TNTex = colTNT.WherePasses(textNoteTypeclassFilter).OfType<TextNoteType>().ToList().Where(p => p.Name == "CS_Arial_2mm").ToList();
                        TextNoteType curTNT = null;
                        // An existing text type named CS_Arial_2mm is reused only when exactly one
                        // such type is found.
                        if (listCS_TNTex.Count == 1)
                        {
                            curTNT = listCS_TNTex[0];
                        }
                        else
                        {
                            // Otherwise the first text note type in the document is duplicated
                            // under that name and set to 2 mm text, where dividing by 304.8
                            // converts millimetres to Revit's internal feet. Its tab size,
                            // background and leader offset parameters are set to 0.
                            curTNT = colTNT.WherePasses(textNoteTypeclassFilter).OfType<TextNoteType>().First();
                            if (curTNT != null)
                            {
                                curTNT = curTNT.Duplicate("CS_Arial_2mm") as TextNoteType;
                                curTNT.get_Parameter(BuiltInParameter.TEXT_SIZE).Set(2.0 / 304.8);
                                curTNT.get_Parameter(BuiltInParameter.TEXT_TAB_SIZE).Set(0);
                                curTNT.get_Parameter(BuiltInParameter.TEXT_BACKGROUND).Set(0);
                                curTNT.get_Parameter(BuiltInParameter.LEADER_OFFSET_SHEET).Set(0);
                            }
                        }

                        // Gathers the id of every created note and line; together they become the
                        // members of the new group.
                        List<ElementId> groupMembers = new List<ElementId>();

                        // Holds one point per layer row, in layer order, so the width notes can
                        // later be placed on the same rows.
                        List<XYZ> rowPoints = new List<XYZ>();

                        double wallThick = 0;
                        int count = 0;

                        RegistryKey userRoot = Registry.CurrentUser;
                        // CreateSubKey opens the key under the current user, creating it if it is
                        // missing.
                        RegistryKey casuaKey = userRoot.CreateSubKey(@"Software\RaldeRio WelneVia");
                        // With regex enabled, the default pattern and replacement drop a trailing
                        // thickness, so "Concrete 200 mm" becomes "Concrete".
                        string pattern = casuaKey.GetValue("Structure_Pattern", "(.*) \\d+ mm").ToString();
                        string replaceWith = casuaKey.GetValue("Structure_ReplaceWith", "$1").ToString();
                        // bool.Parse accepts only true or false text, in any letter case, and
                        // throws on anything else.
                        bool useRegEx = bool.Parse(casuaKey.GetValue("Structure_UseRegEx", "False").ToString());

                        // Without a layer list nothing is drawn, and the old label stays
                        // unchanged.
                        if (touchingElementCSL != null)
                        {
                            ElementId lastGeneratedLine = null;
                            XYZ lastPoint = null;

                            if (lastCreatedPoint != null)
                            {
                                // The top row is placed (layer count + 5) steps up and one step
                                // right of the anchor. For example, 3 layers at 1:50 give 8 × 0.5
                                // = 4 ft up and 0.5 ft right.
                                lastPoint = lastCreatedPoint.Add(currView.UpDirection.Multiply((touchingElementCSL.Count + 1 + 4) * stepForPrior).Add(currView.RightDirection.Multiply(1.0 * stepForPrior)));
                            }
                            else
                            {
                                lastPoint = currentSpineStartPoint.Add(currView.UpDirection.Multiply((touchingElementCSL.Count + 1 + 4) * stepForPrior).Add(currView.RightDirection.Multiply(1.0 * stepForPrior)));
                            }

                            TextNote tn = null;
                            foreach (CompoundStructureLayer layer in touchingElementCSL)
                            {
                                Material mat = doc.GetElement(layer.MaterialId) as Material;
                                // Localized fallback text, used for layers that have no material.
                                string name = Application.LocalizationManager.GetString("Popis skladby Msg4", Application.currentCulture);
                                if (mat != null)
                                {
                                    name = mat.Name;

                                    if (useRegEx)
                                    {
                                        Regex sPattern = new Regex(pattern);
                                        name = sPattern.Replace(name, replaceWith);
                                    }
                                }

                                tn = doc.Create.NewTextNote(currView, lastPoint, currView.RightDirection, currView.UpDirection, textThick, TextAlignFlags.TEF_ALIGN_LEFT, name);

                                // Each material note is 15 steps wide. The width column starts 18
                                // steps to the right, leaving a gap between the two.
                                tn.Width = 15.0 * stepForPrior;
                                tn.TextNoteType = curTNT;

                                groupMembers.Add(tn.Id);

                                // First create "omitted" line
                                Line omittedLine = Line.CreateBound(lastPoint.Subtract(currView.UpDirection.Multiply(0.5 * stepForPrior)), lastPoint.Subtract(currView.RightDirection.Multiply(1.0 * stepForPrior)).Subtract(currView.UpDirection.Multiply(0.5 * stepForPrior)));
                                // A short tick is drawn under each row, running one step left from
                                // half a step below the row point. Its left end is where the
                                // leader meets the first row.
                                DetailCurve omittedDCLine = doc.Create.NewDetailCurve(currView, omittedLine);

                                groupMembers.Add(omittedDCLine.Id);

                                // Create detail line
                                if (count == 0)
                                {
                                    // Only the first row gets a leader, drawn from its tick's left
                                    // end to the anchor. Its id is kept as lastGeneratedLine and
                                    // stored as the label's leader for the next rebuild.
                                    Line drawLine = null;
                                    if (lastCreatedPoint != null)
                                    {
                                        drawLine = Line.CreateBound(lastPoint.Subtract(currView.RightDirection.Multiply(1.0 * stepForPrior)).Subtract(currView.UpDirection.Multiply(0.5 * stepForPrior)), lastCreatedPoint);
                                    }
                                    else
                                    {
                                        drawLine = Line.CreateBound(lastPoint.Subtract(currView.RightDirection.Multiply(1.0 * stepForPrior)).Subtract(currView.UpDirection.Multiply(0.5 * stepForPrior)), currentSpineStartPoint);
                                    }

                                    DetailCurve dc = doc.Create.NewDetailCurve(currView, drawLine);
                                    lastGeneratedLine = dc.Id;

                                    groupMembers.Add(dc.Id);
                                }

                                // The point is recorded before the row moves down, so rowPoints[i]
                                // is the position of layer i.
                                rowPoints.Add(lastPoint);

                                //Subtract appropriate number to row
                                if (tn.Height > (0.02))
                                {
                                    // Notes taller than 0.02 ft leave a gap of two steps below
                                    // them, and other notes leave one step.
                                    lastPoint = lastPoint.Subtract(currView.UpDirection.Multiply(2.0 * stepForPrior));
                                }
                                else
                                {
                                    lastPoint = lastPoint.Subtract(currView.UpDirection.Multiply(1.0 * stepForPrior));
                                }

                                count = count + 1;

                            }

                            int widthRow = 0;

                            // The layer-width column is left out in demo mode.
                            if (!Application.isDemo)
                            {
                                foreach (CompoundStructureLayer layer in touchingElementCSL)
                                {
                                    // Each layer's width is formatted by Utils.getUnit. It is
                                    // placed right-aligned on the matching row, 18 steps to the
                                    // right, in a note 6 steps wide.
                                    string width = Utils.getUnit(layer.Width);
                                    // Create notetext layer width
                                    tn = doc.Create.NewTextNote(currView, rowPoints[widthRow].Add(currView.RightDirection.Multiply(18.0 * stepForPrior)), currView.RightDirection, currView.UpDirection, textThick, TextAlignFlags.TEF_ALIGN_RIGHT, width);

                                    tn.Width = 6 * stepForPrior;
                                    tn.TextNoteType = curTNT;

                                    groupMembers.Add(tn.Id);

                                    widthRow = widthRow + 1;
                                }
                            }

                            // A failed group stops the rebuild, so no other group takes the
                            // label data and the old label stays.
                            Group newGroup = doc.Create.NewGroup(groupMembers);

                            ElementClassFilter classFilter = new ElementClassFilter(typeof(Group));
                            FilteredElementCollector col = new FilteredElementCollector(data.GetDocument());
                            col.WherePasses(classFilter);
                            // newGroup is replaced by the last group the collector returns, and
                            // the stored data goes onto that element.
                            newGroup = col.Last() as Group;
                            // Stores the host the rebuild used, the leader created for the first
                            // row and the shared touchingElements list.
                            GenerateSpine.StoreDataInGroup(newGroup, currentSpineStartPoint, touchingElement.Id, lastGeneratedLine, GenerateSpine.touchingElements);
                            // The old group is ungrouped and its members deleted, then its type is
                            // removed, so only the new label remains.
                            ICollection<ElementId> oldGroupMember = spineGroup.UngroupMembers();
                            doc.Delete(oldGroupMember);
                            doc.Delete(typeId);
                            // The group type name combines the host element and view names. It is set
                            // once the old type is gone, as type names must be unique; a further label
                            // of that name gets a number.
                            newGroup.GroupType.Name = GenerateSpine.FreeGroupTypeName(doc, "CS Popis Skladby - " + touchingElement.Name + " - " + viewTouchingElementInView.Name);
                            // Regenerates so that later reads in the same transaction see the new
                            // elements and geometry.
                            doc.Regenerate();

                        }
                    }
                }

            }
        }

        public string GetAdditionalInformation()
        {
            // Extra text that Revit can show about this updater.
            return "GetAdditionalInformation";
        }

        public ChangePriority GetChangePriority()
        {
            // The change priority Revit uses to order this updater among others.
            return ChangePriority.FreeStanding;
        }

        public UpdaterId GetUpdaterId()
        {
            return updaterID;
        }

        public string GetUpdaterName()
        {
            // Name Revit uses when it reports on this updater.
            return "popis skladby update";
        }
    }

}
