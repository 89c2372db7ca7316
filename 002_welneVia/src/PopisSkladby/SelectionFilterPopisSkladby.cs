/*
 * Lets only floors, roofs, walls and CeilingAndFloor elements be picked, and rejects every
 * sub-element reference.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace PopisSkladby
{
	public class SelectionFilterPopisSkladby : ISelectionFilter
	{
		public bool AllowElement(Element elem)
		{
			if (elem is Floor || elem is RoofBase || elem is Wall || elem is CeilingAndFloor)
			{
				return true;
			}

			return false;
		}

		public bool AllowReference(Reference reference, XYZ position)
		{
			return false;
		}
	}
}
