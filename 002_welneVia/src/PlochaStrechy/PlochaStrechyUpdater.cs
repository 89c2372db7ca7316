/*
 * Clears a roof's computed area whenever Revit reports roofs as modified: Execute looks up each
 * changed roof again and writes the reset values through parameter names translated for the
 * current culture. The id, priority and name methods only hand Revit fixed values for registering
 * and ordering the updater.
 */
using System;
using Autodesk.Revit.DB;

namespace PlochaStrechy
{
    /// <summary>
    /// Registered for the roof category. Like the room area updater, a roof that changes loses
    /// its computed area: the flag is set back to "Ne" and the total to 0.
    /// </summary>
    class PlochaStrechyUpdater : IUpdater
    {
        UpdaterId updaterID;

        public PlochaStrechyUpdater(AddInId id)
        {
            // Revit knows the updater by this pair of add-in id and fixed GUID.
            updaterID = new UpdaterId(id, new Guid("6F0D9C5B-8A17-4E3B-B2D4-1C7E5A9F3B62"));
        }

        public void Execute(UpdaterData data)
        {
            Document doc = data.GetDocument();
            foreach (ElementId id in data.GetModifiedElementIds())
            {
                Element roof = doc.GetElement(id);
                // An id that no longer resolves to an element is skipped.
                if (roof == null)
                    continue;
                // A roof without the parameter under its translated name gives null here and keeps
                // its value.
                Parameter computed = roof.get_Parameter(WelneVia.Application.LocalizationManager.GetString("Plocha Plocha spocitana", WelneVia.Application.currentCulture));
                if (computed != null && !computed.IsReadOnly)
                    computed.Set(WelneVia.Application.LocalizationManager.GetString("Ne", WelneVia.Application.currentCulture));
                Parameter total = roof.get_Parameter(WelneVia.Application.LocalizationManager.GetString("Plocha Celkova plocha", WelneVia.Application.currentCulture));
                if (total != null && !total.IsReadOnly)
                    total.Set(0.0);
            }
        }

        public string GetAdditionalInformation()
        {
            return "GetAdditionalInformation";
        }

        public ChangePriority GetChangePriority()
        {
            return ChangePriority.FloorsRoofsStructuralWalls;
        }

        public UpdaterId GetUpdaterId()
        {
            return updaterID;
        }

        public string GetUpdaterName()
        {
            return "Roof area";
        }
    }
}
