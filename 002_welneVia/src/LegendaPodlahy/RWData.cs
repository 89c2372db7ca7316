using System;
using System.IO;
using Autodesk.Revit.DB;
using WelneVia;

namespace LegendaPodlahy
{
	/// <summary>
	/// Reads and writes the floor legend records in the file "&lt;rvt&gt;.cslp" beside the document.
	/// </summary>
	class RWData
	{
		public Document doc;

		public RWData(Document doc)
		{
			this.doc = doc;
		}

		public void Save(DataFormat df)
		{
			File.WriteAllText(doc.PathName + ".cslp", Code.Encode64(df));
		}

		/// <summary>
		/// Returns null when the file does not exist or holds no legend records.
		/// </summary>
		public DataFormat Read()
		{
			var path = doc.PathName + ".cslp";
			if (!File.Exists(path))
			{
				return null;
			}
			return Code.Decode64(File.ReadAllText(path)) as DataFormat;
		}
	}
}
