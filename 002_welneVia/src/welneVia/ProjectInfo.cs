using System.Collections.Generic;
using System.IO;
using System.Xml.Serialization;
using Autodesk.Revit.DB;

namespace WelneVia
{
    /// <summary>
    /// Time tracking settings of one project, kept as XML in the file "&lt;model&gt;.csinfo" beside the model.
    /// </summary>
    public class ProjectInfo
    {
        public string projectID;
        public bool trackingEnabled;
        public int delayTimeCounter;

        // The .csinfo each open document was last read from: after Save As the document's new
        // path has none yet, and its info is still the one of the file it was saved from.
        static readonly Dictionary<Document, string> readFrom = new Dictionary<Document, string>();

        /// <summary>Returns null when the document has no .csinfo file.</summary>
        public static ProjectInfo ReadProjectInfo(Document doc)
        {
            string path = doc.PathName + ".csinfo";
            if (!File.Exists(path) && !readFrom.TryGetValue(doc, out path)) return null;
            if (!File.Exists(path)) return null;
            readFrom[doc] = path;
            using (var reader = new StreamReader(path))
                return (ProjectInfo)new XmlSerializer(typeof(ProjectInfo)).Deserialize(reader);
        }

        public static void SaveProjectInfo(ProjectInfo info, Document doc)
        {
            string path = doc.PathName + ".csinfo";
            using (var writer = new StreamWriter(path, false))
                new XmlSerializer(typeof(ProjectInfo)).Serialize(writer, info);
            readFrom[doc] = path;
        }
    }
}
