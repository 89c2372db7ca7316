/*
 * Serializable root holding the list of floor-type records, which starts empty.
 */
using System;
using System.Collections.Generic;

namespace LegendaPodlahy
{
	[Serializable]
	class DataFormat
	{
		public List<LegendaPodlahy> describedFloors;
		public DataFormat()
		{
			describedFloors = new List<LegendaPodlahy>();
		}
	}
}
