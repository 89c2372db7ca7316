/*
 * Invalidates plugin-calculated room area data when Revit reports changes to the model.
 * RoomUpdater receives the ids of modified elements. For an Area whose area is zero, it finds the
 * linked room through RWData. For a Room whose current area differs from the area RWData stored
 * for it, it uses that room directly. In both cases it sets the room's localized "computed" text
 * parameter to the localized "Ne", zeroes its total-area number parameter, queues the model curves
 * linked to that room for deletion, and clears the room link held on windows, doors, generic
 * models and walls. WindowHandle separately adapts a raw window handle for WinForms APIs.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Forms;

using Autodesk.Revit.UI;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.ApplicationServices;

namespace PlochaMistnosti
{
    /// <summary>
    /// Adapts a raw native handle to IWin32Window, so it can be passed wherever WinForms expects an
    /// owner window, such as when showing a dialog.
    /// </summary>
    public class WindowHandle : IWin32Window
    {
        /// <summary>
        /// Handle given to the constructor; it is returned unchanged and never modified afterwards.
        /// </summary>
        private IntPtr _hwnd;
        public WindowHandle(IntPtr h)
        {
            _hwnd = h;
        }
        public IntPtr Handle
        {
            get { return _hwnd; }
        }
    }
    
    /// <summary>
    /// Dynamic model updater; the parameter resets and element deletions it makes in Execute become
    /// part of the same change that triggered it.
    /// </summary>
    class RoomUpdater : IUpdater
    {
        /// <summary>
        /// Built once in the constructor and returned by GetUpdaterId, so the same identity is
        /// reported for the updater's whole lifetime.
        /// </summary>
        UpdaterId updaterID;
        public RoomUpdater(AddInId id)
        {
            // The fixed GUID combined with the add-in id forms the updater's identity; changing
            // the GUID gives it a different identity.
            updaterID = new UpdaterId(id, new Guid("E778FC61-2F2C-4F19-814F-999A0E2502DF"));
        }

        /// <summary>
        /// Collects ids to delete while scanning and deletes them only after the loop, so no
        /// element is removed while later ids are still being examined. An Area's own id is queued
        /// together with the room's curves.
        /// </summary>
        public void Execute(UpdaterData data)
        {
            Document doc = data.GetDocument();

            List<ElementId> ModifiedElements = data.GetModifiedElementIds().ToList();
            List<ElementId> DeleteElements = new List<ElementId>();

            foreach (ElementId id in ModifiedElements)
            {
                // An IntegerValue of -1 is the invalid element id, which has no element to look
                // up.
                if (id.IntegerValue == -1)
                    continue;
                Element element = doc.GetElement(id);
                if (element is Area)
                {
                    Area area = element as Area;
                    // Only an area of exactly zero triggers the reset; an area that changed to any
                    // other value passes through this branch untouched.
                    if (area.Area == 0)
                    {
                        // RWData.ReadModelCurve is also used here on an Area to get the room id
                        // linked to it; a null result means there is no link, so nothing is reset.
                        ElementId roomId = RWData.ReadModelCurve(area);
                        if (roomId != null)
                        {
                            Room room = doc.GetElement(roomId) as Room;
                            // Parameter names are looked up through the localization manager for
                            // the current culture, so the lookup key and the actual parameter name
                            // can differ.
                            string roomParameterName = WelneVia.Application.LocalizationManager.GetString("Plocha Plocha spocitana", WelneVia.Application.currentCulture);
                            // getRoomParameter is given the expected ParameterType; the Set call
                            // is skipped whenever it returns null.
                            Parameter roomParameter = CalculateRoomArea.getRoomParameter(room, roomParameterName, ParameterType.Text, doc);
                            if (roomParameter != null)
                            {
                                roomParameter.Set(WelneVia.Application.LocalizationManager.GetString("Ne", WelneVia.Application.currentCulture));
                            }
                            string roomAreaParameterName = WelneVia.Application.LocalizationManager.GetString("Plocha Celkova plocha", WelneVia.Application.currentCulture);
                            roomParameter = CalculateRoomArea.getRoomParameter(room, roomAreaParameterName, ParameterType.Number, doc);
                            if (roomParameter != null)
                            {
                                roomParameter.Set(0.0);
                            }
                            // The zero-area Area itself is removed along with the curves linked to
                            // its room.
                            DeleteElements.Add(id);

                            ElementClassFilter curveElementFilter = new ElementClassFilter(typeof(CurveElement));
                            FilteredElementCollector curveElementCollector = new FilteredElementCollector(doc);
                            // Only ModelCurve instances among the curve elements are checked for a
                            // stored room id; other curve types are ignored.
                            List<ModelCurve> curveElements = curveElementCollector.WherePasses(curveElementFilter).ToElements().OfType<ModelCurve>().ToList();
                            foreach (ModelCurve curve in curveElements)
                            {
                                ElementId storedRoomId = RWData.ReadModelCurve(curve);
                                if (storedRoomId == roomId)
                                {
                                    DeleteElements.Add(curve.Id);
                                }
                            }

                            FilteredElementCollector ReferenceElementsCollector = new FilteredElementCollector(doc);
                            ElementCategoryFilter RECategoryFilter1 = new ElementCategoryFilter(BuiltInCategory.OST_Windows);
                            ElementCategoryFilter RECategoryFilter2 = new ElementCategoryFilter(BuiltInCategory.OST_Doors);
                            ElementCategoryFilter RECategoryFilter3 = new ElementCategoryFilter(BuiltInCategory.OST_GenericModel);
                            // Windows appear twice in the OR list; this does not add elements,
                            // because a logical OR matches each element at most once.
                            ElementCategoryFilter RECategoryFilter4 = new ElementCategoryFilter(BuiltInCategory.OST_Windows);
                            ElementCategoryFilter RECategoryFilter5 = new ElementCategoryFilter(BuiltInCategory.OST_Walls);
                            List<ElementFilter> RECategoryFilterList = new List<ElementFilter>();
                            RECategoryFilterList.Add(RECategoryFilter1);
                            RECategoryFilterList.Add(RECategoryFilter2);
                            RECategoryFilterList.Add(RECategoryFilter3);
                            RECategoryFilterList.Add(RECategoryFilter4);
                            RECategoryFilterList.Add(RECategoryFilter5);
                            LogicalOrFilter REFilter = new LogicalOrFilter(RECategoryFilterList);
                            List<Element> ReferenceElements = ReferenceElementsCollector.WherePasses(REFilter).ToElements().ToList();
                            foreach (Element referenceElement in ReferenceElements)
                            {
                                // Each window, door, generic model or wall linked to this room
                                // gets id -1 written back, which unlinks it from the room without
                                // deleting it.
                                ElementId storedRoomId = RWData.ReadModelCurve(referenceElement);
                                if (storedRoomId == roomId)
                                    RWData.StoreDataInModelCurve(new ElementId(-1), referenceElement);
                            }
                        }
                    }
                }
                if (element is Room)
                {
                    // A stored value of -1 is treated as "no stored area", so the room is skipped;
                    // only rooms with a stored area are compared.
                    double storedArea = RWData.ReadRoomArea(element);
                    if (storedArea != -1)
                    {
                        // This is an exact floating-point comparison, so any difference from the
                        // stored value, however small, triggers the reset. For example, a stored
                        // 20.0 against a current 20.0001 resets the room.
                        if ((element as Room).Area != storedArea)
                        {
                            Room room = element as Room;
                            string roomParameterName = WelneVia.Application.LocalizationManager.GetString("Plocha Plocha spocitana", WelneVia.Application.currentCulture);
                            Parameter roomParameter = CalculateRoomArea.getRoomParameter(room, roomParameterName, ParameterType.Text, doc);
                            if (roomParameter != null)
                            {
                                roomParameter.Set(WelneVia.Application.LocalizationManager.GetString("Ne", WelneVia.Application.currentCulture));
                            }
                            string roomAreaParameterName = WelneVia.Application.LocalizationManager.GetString("Plocha Celkova plocha", WelneVia.Application.currentCulture);
                            roomParameter = CalculateRoomArea.getRoomParameter(room, roomAreaParameterName, ParameterType.Number, doc);
                            if (roomParameter != null)
                            {
                                roomParameter.Set(0.0);
                            }

                            ElementClassFilter curveElementFilter = new ElementClassFilter(typeof(CurveElement));
                            FilteredElementCollector curveElementCollector = new FilteredElementCollector(doc);
                            List<ModelCurve> curveElements = curveElementCollector.WherePasses(curveElementFilter).ToElements().OfType<ModelCurve>().ToList();
                            foreach (ModelCurve curve in curveElements)
                            {
                                // Same curve scan as the Area branch, but matched against the
                                // modified room's own id; the room itself is not queued for
                                // deletion.
                                ElementId roomId = RWData.ReadModelCurve(curve);
                                if (roomId == room.Id)
                                {
                                    DeleteElements.Add(curve.Id);
                                }
                            }

                            FilteredElementCollector ReferenceElementsCollector = new FilteredElementCollector(doc);
                            ElementCategoryFilter RECategoryFilter1 = new ElementCategoryFilter(BuiltInCategory.OST_Windows);
                            ElementCategoryFilter RECategoryFilter2 = new ElementCategoryFilter(BuiltInCategory.OST_Doors);
                            ElementCategoryFilter RECategoryFilter3 = new ElementCategoryFilter(BuiltInCategory.OST_GenericModel);
                            ElementCategoryFilter RECategoryFilter4 = new ElementCategoryFilter(BuiltInCategory.OST_Windows);
                            ElementCategoryFilter RECategoryFilter5 = new ElementCategoryFilter(BuiltInCategory.OST_Walls);
                            List<ElementFilter> RECategoryFilterList = new List<ElementFilter>();
                            RECategoryFilterList.Add(RECategoryFilter1);
                            RECategoryFilterList.Add(RECategoryFilter2);
                            RECategoryFilterList.Add(RECategoryFilter3);
                            RECategoryFilterList.Add(RECategoryFilter4);
                            RECategoryFilterList.Add(RECategoryFilter5);
                            LogicalOrFilter REFilter = new LogicalOrFilter(RECategoryFilterList);
                            List<Element> ReferenceElements = ReferenceElementsCollector.WherePasses(REFilter).ToElements().ToList();
                            foreach (Element referenceElement in ReferenceElements)
                            {
                                ElementId roomId = RWData.ReadModelCurve(referenceElement);
                                // Compares against element.Id, which is the same element as room,
                                // so this matches exactly the curve scan above.
                                if (roomId == element.Id)
                                    RWData.StoreDataInModelCurve(new ElementId(-1), referenceElement);
                            }
                        }
                    }
                }
            }
            // A single bulk delete covers every element queued by both branches across all
            // modified ids in this call.
            doc.Delete(DeleteElements);
        }

        public string GetAdditionalInformation()
        {
            // Fixed text returned to Revit as the updater's extra information.
            return "GetAdditionalInformation";
        }

        public ChangePriority GetChangePriority()
        {
            // Tells Revit where this updater runs relative to other updaters that fire in the same
            // change.
            return ChangePriority.DoorsOpeningsWindows;
        }

        public UpdaterId GetUpdaterId()
        {
            return updaterID;
        }

        /// <summary>
        /// Display name Revit uses to identify this updater to users.
        /// </summary>
        public string GetUpdaterName()

        {
            return "Room area";
        }
    }
}
