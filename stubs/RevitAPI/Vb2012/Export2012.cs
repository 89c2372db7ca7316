// Part of the Revit API stand-in: the DWG export and printing the VB add-in (welneVia) calls. The CAD kernel is
// not rebuilt: an exported "DWG" is a text file listing the view and the elements shown in it, beside it the
// .pcp layer file Revit writes; a print to file writes the view and printer to that file.
using System.Collections.Generic;
using System.IO;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public partial class DWGExportOptions
    {
        public ACADVersion FileVersion { get; set; } = ACADVersion.Default;
        public bool MergedViews { get; set; }
        public PropOverrideMode PropOverrides { get; set; }
        public LineScaling LineScaling { get; set; } = LineScaling.PaperSpace;
        public bool SharedCoords { get; set; }
        public ExportUnit TargetUnit { get; set; }
        public SolidGeometry ExportOfSolids { get; set; }
        public bool ExportingAreas { get; set; }
        public string LayerMapping { get; set; } = "";
    }

    public partial class Document
    {
        /// <summary>Writes folder/name.dwg for the views (one file, as with MergedViews) and folder/name.pcp.</summary>
        public bool Export(string folder, string name, ICollection<ElementId> views, DWGExportOptions options)
        {
            var lines = new List<string> { "DWG " + options.FileVersion + " unit " + options.TargetUnit + " layers " + options.LayerMapping };
            foreach (var v in views.Select(GetElement).OfType<View>())
            {
                lines.Add("view " + v.Id + " " + v.Name);
                lines.AddRange(AllElements.Where(e => e.OwnerViewId == v.Id || !e.ViewSpecific && !(e is ElementType) && !(e is View) && e.Category != null)
                    .Select(e => "  " + e.Id + " " + e.Category?.Name + " " + e.Name));
            }
            File.WriteAllLines(Path.Combine(folder, name + ".dwg"), lines);
            File.WriteAllText(Path.Combine(folder, name + ".pcp"), "layer mapping " + options.LayerMapping + "\n");
            return true;
        }
        PrintManager printManager;
        public PrintManager PrintManager => printManager ?? (printManager = new PrintManager());
    }

    public partial class PrintManager
    {
        public bool PrintToFile { get; set; }
        public string PrintToFileName { get; set; } = "";
        public string PrinterName { get; private set; } = "";
        public void SelectNewPrintDriver(string printer) => PrinterName = printer;
        public bool SubmitPrint(View view)
        {
            if (PrintToFile) File.WriteAllText(PrintToFileName, "print of view " + view.Id + " " + view.Name + " on " + PrinterName + "\n");
            return true;
        }
    }
}
