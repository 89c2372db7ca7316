/*
 * Lets the user pick one element and, when it is a room, passes it with the application, UI
 * document, document and active view to CalculateRoomArea, returning the Result of its Calculate
 * call. Cancelling the pick gives Cancelled; picking anything other than a room gives Failed with
 * a localized message.
 */
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.UI;
using Autodesk.Revit.UI.Selection;

namespace PlochaMistnosti
{
    /// <summary>
    /// Picks a room and computes its area with its door and window niches (CalculateRoomArea).
    /// </summary>
    [Transaction(TransactionMode.Manual)]
    [Regeneration(RegenerationOption.Manual)]
    public class Command : IExternalCommand
    {
        public Result Execute(ExternalCommandData commandData, ref string message, ElementSet elements)
        {
            UIDocument uidoc = commandData.Application.ActiveUIDocument;
            Room room;
            try
            {
                // The cast with as yields null rather than throwing for a non-room element, which
                // the check below turns into Failed; the same localized string is both the pick
                // prompt and that failure message.
                room = uidoc.Document.GetElement(uidoc.Selection.PickObject(ObjectType.Element, WelneVia.Application.LocalizationManager.GetString("Plocha mistnosti", WelneVia.Application.currentCulture))) as Room;
            }
            catch (Autodesk.Revit.Exceptions.OperationCanceledException)
            {
                // Pressing Esc during the pick throws this exception, so the command ends as
                // cancelled.
                return Result.Cancelled;
            }
            if (room == null)
            {
                message = WelneVia.Application.LocalizationManager.GetString("Plocha mistnosti", WelneVia.Application.currentCulture);
                return Result.Failed;
            }

            CalculateRoomArea calculateRoomArea = new CalculateRoomArea();
            calculateRoomArea.uiApp = commandData.Application;
            calculateRoomArea.uidoc = uidoc;
            calculateRoomArea.document = uidoc.Document;
            calculateRoomArea.view = uidoc.Document.ActiveView;
            return calculateRoomArea.Calculate(room);
        }
    }
}
