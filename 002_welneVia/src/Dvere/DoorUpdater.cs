namespace Dvere
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using Autodesk.Revit.DB;

    /// <summary>
    /// Door updater class
    /// </summary>
    public class DoorUpdater : IUpdater
    {
        //------------------------------   VARIABLES   ------------------------------

        /// <summary>
        /// Updater ID
        /// </summary>
        private UpdaterId updaterID;

        /// <summary>
        /// If curren updater modified elements, it will not called again. We will lost performance
        /// </summary>
        public bool createdByMe = false;

        //------------------------------   CONSTRUCTOR   ------------------------------

        /// <summary>
        /// Door updater constructor
        /// </summary>
        /// <param name="id">add in id</param>
        public DoorUpdater(AddInId id)
        {
            // The GUID must not change, because registration, triggers and the enable and disable
            // commands all find the updater by this id.
            updaterID = new UpdaterId(id, new Guid("E5557FB6-5B05-4A24-B942-2A539DA60318"));
        }

        //------------------------------   METHODS   ------------------------------

        /// <summary>
        /// Execute method - called from Revit
        /// </summary>
        /// <param name="data">Updater data</param>
        public void Execute(UpdaterData data)
        {
            // If curren updater modified elements, it will not called again. We will lost performance
            if (!createdByMe)
            {
                // ADDED + MODIFIED
                List<ElementId> ids = data.GetModifiedElementIds().ToList();
                // Modified ids come first and added ids follow, and each one is described on its
                // own.
                ids.AddRange(data.GetAddedElementIds().ToList());

                // CLASS FOR DESCRIBE DOOR
                DescribeDoor describeDoor = new DescribeDoor();
                // One DescribeDoor serves every id in this call and is bound to the document that
                // raised the change.
                describeDoor.document = data.GetDocument();

                // NOT FOR FAMILY DOCUMENT
                if (!data.GetDocument().IsFamilyDocument)
                {
                    // FOR ALL DOORS
                    foreach (ElementId id in ids)
                    {
                        try
                        {
                            // Doors are labelled in the document's active view only, unlike the
                            // full command, which goes over every floor plan.
                            describeDoor.execute(id, data.GetDocument().ActiveView, false);
                        }
                        catch(Exception ex)
                        {
                            // A door that throws shows its message, and the loop continues with
                            // the next id.
                            System.Windows.Forms.MessageBox.Show(ex.Message);
                        }
                    }
                }

                // CLEAR LIST
                ids.Clear();


            }
            // updater executed
            else
            {
                // When createdByMe is set, this run does nothing and clears the flag, so only the
                // next single call is skipped.
                createdByMe = false;
            }
        }

        /// <summary>
        /// Textual information for updater
        /// </summary>
        /// <returns></returns>
        public string GetAdditionalInformation()
        {
            return "GetAdditionalInformation";
        }

        /// <summary>
        /// Change priority
        /// </summary>
        /// <returns></returns>
        public ChangePriority GetChangePriority()
        {
            // Revit orders updaters by this priority, and Annotations places this updater among
            // those that change annotations.
            return ChangePriority.Annotations;
        }

        /// <summary>
        /// Updater id
        /// </summary>
        /// <returns></returns>
        public UpdaterId GetUpdaterId()
        {
            // The same id object is returned on every call and comes from the fixed GUID set in
            // the constructor.
            return updaterID;
        }

        /// <summary>
        /// Updater name
        /// </summary>
        /// <returns></returns>
        public string GetUpdaterName()
        {
            return "rozpoznani levych a pravych dveri";
        }
    }
}
