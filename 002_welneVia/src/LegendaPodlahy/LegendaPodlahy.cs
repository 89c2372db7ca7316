/*
 * Serializable per-type record: type id, isGenerated flag and the nullable id of its drawn sample.
 */
using System;
using Autodesk.Revit.DB;

namespace LegendaPodlahy
{
	[Serializable]
	class LegendaPodlahy
	{
		public int floorTypeID;
		public bool isGenerated;
		public int? generatedElement;
	}
}
