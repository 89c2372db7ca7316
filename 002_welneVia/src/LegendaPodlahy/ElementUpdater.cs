/*
 * Dynamic updater that reacts to deletions of triggered sample elements. It finds the record whose
 * generatedElement equals the deleted id, marks it not generated and clears its id. This happens
 * only when a file at the document path plus ".cslp" exists; the records are then read and saved
 * through RWData.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using System.IO;


namespace LegendaPodlahy
{
	class ElementUpdater : IUpdater
	{
		private UpdaterId updaterID;

		public ElementUpdater(AddInId id)
		{
			// A fixed GUID combined with the add-in id identifies the updater, so registration
			// checks and triggers always use the same id.
			updaterID = new UpdaterId(id, (new Guid("1CF32892-3C25-41A7-AAC8-2C2E23780CD0")));
		}

		public void Execute(UpdaterData data)
		{

			List<ElementId> deleteElements = data.GetDeletedElementIds().ToList();


			if (File.Exists(data.GetDocument().PathName + ".cslp")) {
				RWData dataManager = new RWData(data.GetDocument());
				DataFormat dataLegend = dataManager.Read();
				foreach (ElementId eID in deleteElements) {
					var listOfDescribedFloors = dataLegend.describedFloors.Where(p => p.generatedElement == eID.IntegerValue).ToList();
					if (listOfDescribedFloors.Count > 0) {
						listOfDescribedFloors[0].isGenerated = false;
						listOfDescribedFloors[0].generatedElement = null;
					}
				}
				dataManager.Save(dataLegend);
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
			return "Legenda Podlahy";
		}
	}
}
