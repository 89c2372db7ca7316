// Part of the Revit API stand-in (the CAD host is not rebuilt): duct and piping systems, insulation, fittings
// placed between connectors, symbols placed in a view. A system's network is its members and everything joined
// to them through connectors. Model file: a system holds members="12 13" (the elements it starts from).
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using Autodesk.Revit.DB.Mechanical;
using Autodesk.Revit.DB.Plumbing;

namespace Autodesk.Revit.DB
{
    public partial class MEPSystem
    {
        internal readonly List<ElementId> Members = new List<ElementId>();
        /// <summary>Stand-in: the members and every element reached from them through joined connectors.</summary>
        internal HashSet<Element> Network()
        {
            var seen = new HashSet<Element>(Members.Select(Document.GetElement).Where(e => e != null));
            var todo = new Queue<Element>(seen);
            while (todo.Count > 0)
            {
                var e = todo.Dequeue();
                var cm = e is MEPCurve c ? c.ConnectorManager : (e as FamilyInstance)?.MEPModel?.ConnectorManager;
                if (cm == null) continue;
                foreach (Connector con in cm.Connectors) foreach (Connector r in con.AllRefs) if (seen.Add(r.Owner)) todo.Enqueue(r.Owner);
            }
            return seen;
        }
        static bool IsFitting(Element e) => e.Category?.BuiltInCategory == BuiltInCategory.OST_DuctFitting || e.Category?.BuiltInCategory == BuiltInCategory.OST_PipeFitting;
        ElementSet Set(System.Func<Element, bool> f) { var s = new ElementSet(); foreach (var e in Network().Where(f).OrderBy(e => e.Id.IntegerValue)) s.Insert(e); return s; }
        /// <summary>The ducts or pipes and fittings of the system.</summary>
        internal ElementSet Curves => Set(e => e is MEPCurve || IsFitting(e));
        /// <summary>The terminals and equipment of the system.</summary>
        public ElementSet Elements => Set(e => e is FamilyInstance && !IsFitting(e));
        protected internal override void ReadXml(XElement x) => Members.AddRange(((string)x.Attribute("members") ?? "").Split(new[] { ' ' }, System.StringSplitOptions.RemoveEmptyEntries).Select(RevitStub.ModelFile.Id));
        protected internal override void WriteXml(XElement x) => x.Add(new XAttribute("members", string.Join(" ", Members)));
    }

    public partial class InsulationLiningBase
    {
        public static ICollection<ElementId> GetInsulationIds(Document doc, ElementId hostId) => doc.AllElements.OfType<InsulationLiningBase>().Where(i => i.HostId == hostId).Select(i => i.Id).ToList();
        public double Thickness => LookupParameter("Thickness")?.AsDouble() ?? 0;
        internal static T Create<T>(Document doc, ElementId hostId, ElementId typeId, double thickness, BuiltInCategory cat) where T : InsulationLiningBase, new()
        {
            var i = new T { Category = Category.Of(cat), HostId = hostId, Name = doc.GetElement(typeId)?.Name ?? "" };
            i.ChangeTypeId(typeId);
            i.AddParameter("Thickness", thickness);
            return doc.AddElement(i);
        }
    }

    public partial class SketchPlane
    {
        public static SketchPlane Create(Document doc, Plane plane) => doc.AddElement(new SketchPlane { Plane = plane });
        /// <summary>Model file: origin=".." normal=".."; one owned by a view (view="..", after the view) is that view's sketch plane.</summary>
        protected internal override void ReadXml(XElement x)
        {
            Plane = new Plane(RevitStub.ModelFile.Pt((string)x.Attribute("normal") ?? "0 0 1"), RevitStub.ModelFile.Pt((string)x.Attribute("origin") ?? "0 0 0"));
            if (Document.GetElement(OwnerViewId) is View v) v.SketchPlane = this;
        }
        protected internal override void WriteXml(XElement x) { x.Add(new XAttribute("origin", RevitStub.ModelFile.Pt(Plane.Origin)), new XAttribute("normal", RevitStub.ModelFile.Pt(Plane.Normal))); }
    }
}
namespace Autodesk.Revit.DB.Mechanical
{
    public partial class MechanicalSystem { public ElementSet DuctNetwork => Curves; }
    public partial class DuctInsulation
    {
        public static DuctInsulation Create(Document doc, ElementId ductId, ElementId typeId, double thickness) => Create<DuctInsulation>(doc, ductId, typeId, thickness, BuiltInCategory.OST_DuctInsulations);
    }
}
namespace Autodesk.Revit.DB.Plumbing
{
    public partial class PipingSystem { public ElementSet PipingNetwork => Curves; }
    public partial class PipeInsulation
    {
        public static PipeInsulation Create(Document doc, ElementId pipeId, ElementId typeId, double thickness) => Create<PipeInsulation>(doc, pipeId, typeId, thickness, BuiltInCategory.OST_PipeInsulations);
    }
}

namespace Autodesk.Revit.Creation
{
    using Autodesk.Revit.DB;

    public partial class Document
    {
        /// <summary>Stand-in: a fitting instance (the document's first family type of the fitting category, if any) with a connector at each
        /// given point, joined to the given connectors; it has a Mark and no length of its own.</summary>
        FamilyInstance NewFitting(string name, XYZ at, Element of, params (XYZ, Connector)[] ends)
        {
            var cat = Category.Of(of is Pipe || of?.Category?.BuiltInCategory == BuiltInCategory.OST_PipeCurves ? BuiltInCategory.OST_PipeFitting : BuiltInCategory.OST_DuctFitting);
            var fi = new FamilyInstance { Name = name, Category = cat, Location = new LocationPoint(at) };
            var type = Doc.AllElements.OfType<FamilySymbol>().FirstOrDefault(s => s.Category == cat);
            if (type != null) fi.ChangeTypeId(type.Id);
            fi.AddParameter(BuiltInParameter.ALL_MODEL_MARK, "");
            Doc.AddElement(fi);
            foreach (var (p, c) in ends) { var mine = Connector.Add(fi, p); if (c != null) mine.ConnectTo(c); }
            return fi;
        }
        public FamilyInstance NewUnionFitting(Connector a, Connector b) => NewFitting("Union", (a.Origin + b.Origin) / 2, a.Owner, (a.Origin, a), (b.Origin, b));
        /// <summary>A tap on the curve where the connector's line meets it: the curve gains a connector there.</summary>
        public FamilyInstance NewTakeoffFitting(Connector c, MEPCurve curve)
        {
            var at = ((LocationCurve)curve.Location).Curve.Project(c.Origin).XYZPoint;
            var fi = NewFitting("Takeoff", at, curve, (c.Origin, c), (at, null));
            Connector.Add(curve, at, ConnectorType.Curve).ConnectTo(new Connector(fi, 1));
            return fi;
        }
        /// <summary>An instance of a symbol drawn in the view (annotation symbol, detail component).</summary>
        public FamilyInstance NewFamilyInstance(XYZ origin, FamilySymbol symbol, View view)
        {
            var fi = new FamilyInstance { Name = symbol.Name, Category = symbol.Category, OwnerViewId = view.Id, Location = new LocationPoint(origin) };
            fi.ChangeTypeId(symbol.Id);
            return Doc.AddElement(fi);
        }
    }
}
