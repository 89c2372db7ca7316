/*
 * Describes the element kinds that can be chosen, rooms ("Místnost") and spaces ("Prostor"). Each
 * entry pairs a display name and ROOM_NUMBER as the identifying parameter with a type test and a
 * delegate that narrows a collector. ToString returns the name, so lists of these show it.
 */
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Architecture;
using Autodesk.Revit.DB.Mechanical;

namespace PodlahyvMistnosti
{
	public class ElementType
	{
		public delegate bool IsOfTypeDelegate(Element elem);
		public delegate void AddFilterDelegate(FilteredElementCollector collector);
		public IsOfTypeDelegate IsOfType;
		public AddFilterDelegate AddFilter;
		public string Name;
		public BuiltInParameter ElementParameter;
		public override string ToString()
		{
			return this.Name;
		}
		public ElementType(string name, BuiltInParameter elementParameter, IsOfTypeDelegate isOfType, AddFilterDelegate addFilter)
		{
			Name = name;
			ElementParameter = elementParameter;
			IsOfType = isOfType;
			AddFilter = addFilter;

		}
		/// <summary>
		/// This shared static array is the fixed list of choices, in display order.
		/// </summary>
		public static ElementType[] ElementTypes = {
			new ElementType("Místnost", BuiltInParameter.ROOM_NUMBER, elem => elem is Room,
				collector => collector.WherePasses(new RoomFilter())),
			new ElementType("Prostor", BuiltInParameter.ROOM_NUMBER, elem => elem is Space,
				collector => collector.WherePasses(new SpaceFilter())),
		};
	}
}
