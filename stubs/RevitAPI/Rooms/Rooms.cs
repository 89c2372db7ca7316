// Part of the Revit API stand-in (the CAD host is not rebuilt): rooms, their boundary and spatial geometry, area
// plans, areas and area boundary lines. The stand-in's simple model: a room (or a floor) is one closed polygon given
// in the model file as <boundary>x y z; x y z; ...</boundary>; the room's sides lie on the faces of the walls around it,
// a floor is under the room when their polygons overlap. An area's size is the loop of its plan's boundary lines
// around its point.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using Autodesk.Revit.DB.Architecture;

namespace Autodesk.Revit.DB
{
    /// <summary>Stand-in: a closed polygon in plan (rooms, floors, area loops).</summary>
    internal static class Polygon
    {
        public static List<XYZ> Read(XElement x) => x.Element("boundary")?.Value.Split(';').Where(s => s.Trim().Length > 0).Select(RevitStub.ModelFile.Pt).ToList() ?? new List<XYZ>();
        public static void Write(XElement x, List<XYZ> pts) { if (pts.Count > 0) x.Add(new XElement("boundary", string.Join("; ", pts.Select(RevitStub.ModelFile.Pt)))); }
        public static double Area(IList<XYZ> p) => Math.Abs(Enumerable.Range(0, p.Count).Sum(i => p[i].X * p[(i + 1) % p.Count].Y - p[(i + 1) % p.Count].X * p[i].Y)) / 2;
        /// <summary>Inside or on an edge, in plan.</summary>
        public static bool Contains(IList<XYZ> p, double x, double y)
        {
            bool inside = false;
            for (int i = 0, j = p.Count - 1; i < p.Count; j = i++)
            {
                XYZ a = p[j], b = p[i];
                if (Line.CreateBound(new XYZ(a.X, a.Y, 0), new XYZ(b.X, b.Y, 0)).Distance(new XYZ(x, y, 0)) < 1e-9) return true;
                if ((b.Y > y) != (a.Y > y) && x < (a.X - b.X) * (y - b.Y) / (a.Y - b.Y) + b.X) inside = !inside;
            }
            return inside;
        }
        public static IEnumerable<Line> Edges(IList<XYZ> p) => Enumerable.Range(0, p.Count).Select(i => Line.CreateBound(p[i], p[(i + 1) % p.Count]));
        /// <summary>The two polygons' boxes in plan overlap with some area.</summary>
        public static bool Overlap(IList<XYZ> a, IList<XYZ> b) =>
            Math.Min(a.Max(p => p.X), b.Max(p => p.X)) - Math.Max(a.Min(p => p.X), b.Min(p => p.X)) > 1e-6 &&
            Math.Min(a.Max(p => p.Y), b.Max(p => p.Y)) - Math.Max(a.Min(p => p.Y), b.Min(p => p.Y)) > 1e-6;
    }

    public partial class BoundarySegment
    {
        public Curve Curve { get; internal set; }
        /// <summary>The wall the segment runs along (InvalidElementId when none).</summary>
        public ElementId ElementId { get; internal set; } = ElementId.InvalidElementId;
    }
    public partial class SpatialElementBoundaryOptions { }

    public partial class SpatialElementBoundarySubface
    {
        public LinkElementId SpatialBoundaryElement { get; internal set; }
    }
    public partial class SpatialElementGeometryResults
    {
        internal Solid Solid = new Solid();
        internal readonly Dictionary<Face, IList<SpatialElementBoundarySubface>> Subfaces = new Dictionary<Face, IList<SpatialElementBoundarySubface>>();
        public Solid GetGeometry() => Solid;
        public IList<SpatialElementBoundarySubface> GetBoundaryFaceInfo(Face f) => Subfaces.TryGetValue(f, out var l) ? l : new List<SpatialElementBoundarySubface>();
        internal void Add(Face f, IEnumerable<ElementId> ids) { Solid.Faces.Append(f); Subfaces[f] = ids.Select(id => new SpatialElementBoundarySubface { SpatialBoundaryElement = new LinkElementId(id) }).ToList(); }
    }
    /// <summary>The room's solid: a face per boundary side (bounded by the wall it runs along), its top, and its bottom
    /// (bounded by the floors under it).</summary>
    public partial class SpatialElementGeometryCalculator
    {
        readonly Document doc;
        public SpatialElementGeometryCalculator(Document d) { doc = d; }
        public SpatialElementGeometryResults CalculateSpatialElementGeometry(SpatialElement e)
        {
            var room = e as Room;
            if (room == null || room.Boundary.Count < 3) throw new Autodesk.Revit.Exceptions.ArgumentException("The spatial element is not enclosed.");
            var r = new SpatialElementGeometryResults();
            foreach (var seg in room.GetBoundarySegments(new SpatialElementBoundaryOptions())[0])
                r.Add(new PlanarFace { Origin = seg.Curve.GetEndPoint(0), FaceNormal = (seg.Curve as Line).Direction.CrossProduct(XYZ.BasisZ) }, new[] { seg.ElementId });
            r.Add(new PlanarFace { Origin = room.Boundary[0], FaceNormal = XYZ.BasisZ }, new ElementId[0]);
            var floors = doc.AllElements.OfType<Floor>().Where(f => f.LevelId == room.LevelId && f.Boundary.Count > 2 && Polygon.Overlap(f.Boundary, room.Boundary));
            r.Add(new PlanarFace { Origin = room.Boundary[0], FaceNormal = XYZ.BasisZ.Negate() }, floors.Select(f => f.Id));
            return r;
        }
    }
}

namespace Autodesk.Revit.DB.Architecture
{
    public partial class Room
    {
        List<XYZ> boundary = new List<XYZ>();
        /// <summary>Stand-in: the room's boundary polygon.</summary>
        public IList<XYZ> Boundary => boundary;
        internal double Height => get_Parameter(BuiltInParameter.ROOM_HEIGHT)?.AsDouble() ?? 10;
        /// <summary>Stand-in: what moving the walls around a room does: a new boundary, and so a new area.</summary>
        public void SetBoundary(IList<XYZ> points)
        {
            var old = boundary; Changing(() => boundary = old);
            boundary = points.ToList();
            (get_Parameter(BuiltInParameter.ROOM_AREA) ?? AddParameter(BuiltInParameter.ROOM_AREA, 0.0, true)).SetComputed(Polygon.Area(boundary));
        }
        protected internal override void ReadXml(XElement x)
        {
            boundary = Polygon.Read(x);
            if (boundary.Count > 2 && get_Parameter(BuiltInParameter.ROOM_AREA) == null) AddParameter(BuiltInParameter.ROOM_AREA, Polygon.Area(boundary), true);
        }
        protected internal override void WriteXml(XElement x) => Polygon.Write(x, boundary);

        /// <summary>One loop; each side names the wall whose face it lies on.</summary>
        public IList<IList<BoundarySegment>> GetBoundarySegments(SpatialElementBoundaryOptions o)
        {
            if (boundary.Count < 3) return new List<IList<BoundarySegment>>();
            var walls = Document.AllElements.OfType<Wall>().Where(w => w.LevelId == LevelId).ToList();
            bool On(Line face, XYZ p) => face.Distance(new XYZ(p.X, p.Y, face.GetEndPoint(0).Z)) < 1e-6;
            IList<BoundarySegment> loop = Polygon.Edges(boundary).Select(l => new BoundarySegment
            {
                Curve = l,
                ElementId = walls.FirstOrDefault(w => w.FaceLines().Any(f => On(f, l.GetEndPoint(0)) && On(f, l.GetEndPoint(1))))?.Id ?? ElementId.InvalidElementId
            }).ToList();
            return new List<IList<BoundarySegment>> { loop };
        }
        public bool IsPointInRoom(XYZ p)
        {
            if (boundary.Count < 3) return false;
            double z0 = boundary[0].Z;
            return p.Z >= z0 - 1e-9 && p.Z <= z0 + Height + 1e-9 && Polygon.Contains(boundary, p.X, p.Y);
        }
    }
}

namespace Autodesk.Revit.DB
{
    public partial class Floor
    {
        List<XYZ> boundary = new List<XYZ>();
        /// <summary>Stand-in: the floor's outline.</summary>
        public IList<XYZ> Boundary => boundary;
        protected internal override void ReadXml(XElement x) => boundary = Polygon.Read(x);
        protected internal override void WriteXml(XElement x) => Polygon.Write(x, boundary);
        public override BoundingBoxXYZ get_BoundingBox(View view) => boundary.Count > 0 ? BoundingBoxXYZ.Around(boundary) : base.get_BoundingBox(view);
        /// <summary>The analytical model of a floor: its outline.</summary>
        public Autodesk.Revit.DB.Structure.AnalyticalModel GetAnalyticalModel() => boundary.Count > 2 ? new Autodesk.Revit.DB.Structure.AnalyticalModel { Curves = Polygon.Edges(boundary).Cast<Curve>().ToList() } : null;
    }

    public partial class Wall
    {
        /// <summary>Stand-in: the two faces of a straight wall as lines at its base, left then right of its direction.</summary>
        internal IEnumerable<Line> FaceLines()
        {
            if (!(WallBox.Of(this) is WallBox b)) yield break;
            var n = b.N * b.HalfWidth; var end = ((LocationCurve)Location).Curve.GetEndPoint(1);
            yield return Line.CreateBound(b.O + n, end + n);
            yield return Line.CreateBound(b.O - n, end - n);
        }
    }

    public partial class ViewFamilyType
    {
        protected internal override void ReadXml(XElement x) { if (x.Attribute("viewFamily") != null) ViewFamily = (ViewFamily)Enum.Parse(typeof(ViewFamily), (string)x.Attribute("viewFamily")); }
        protected internal override void WriteXml(XElement x) => x.SetAttributeValue("viewFamily", ViewFamily);
    }
    public partial class ViewPlan
    {
        /// <summary>A new plan of the type's family (an area plan for an AreaPlan type) on the level.</summary>
        public static ViewPlan Create(Document doc, ElementId viewFamilyTypeId, ElementId levelId)
        {
            var type = doc.GetElement(viewFamilyTypeId) as ViewFamilyType;
            var level = doc.GetElement(levelId) as Level;
            var v = new ViewPlan { Name = level?.Name ?? "Plan", LevelId = levelId, Category = Category.Of(BuiltInCategory.OST_Views), ViewType = type?.ViewFamily == ViewFamily.AreaPlan ? ViewType.AreaPlan : ViewType.FloorPlan };
            v.ChangeTypeId(viewFamilyTypeId);
            doc.AddElement(v);
            v.SketchPlane = SketchPlane.Create(doc, Plane.CreateByNormalAndOrigin(XYZ.BasisZ, new XYZ(0, 0, level?.Elevation ?? 0)));
            return v;
        }
    }
    public partial class View3D
    {
        public static View3D CreateIsometric(Document doc, ElementId viewFamilyTypeId)
        {
            var v = new View3D { Name = "{3D}", ViewType = ViewType.ThreeD, Category = Category.Of(BuiltInCategory.OST_Views), ViewDirection = new XYZ(-1, 1, -1).Normalize() };
            v.ChangeTypeId(viewFamilyTypeId);
            return doc.AddElement(v);
        }
    }
    public partial class ViewSection
    {
        public static ViewSection CreateDetail(Document doc, ElementId viewFamilyTypeId, BoundingBoxXYZ box)
        {
            var t = box.Transform ?? Transform.Identity;
            var v = new ViewSection { Name = "Detail", ViewType = ViewType.Detail, Category = Category.Of(BuiltInCategory.OST_Views), CropBox = box, Origin = t.Origin, RightDirection = t.BasisX, UpDirection = t.BasisY, ViewDirection = t.BasisZ };
            v.ChangeTypeId(viewFamilyTypeId);
            return doc.AddElement(v);
        }
    }
}

namespace Autodesk.Revit.DB.Structure
{
    public partial class AnalyticalModel
    {
        internal IList<Curve> Curves = new List<Curve>();
        public IList<Curve> GetCurves(AnalyticalCurveType t) => Curves;
    }
}

namespace Autodesk.Revit.Creation
{
    using Autodesk.Revit.DB;
    public partial class Document
    {
        /// <summary>An area boundary line, drawn in the area plan.</summary>
        public ModelCurve NewAreaBoundaryLine(SketchPlane plane, Curve curve, ViewPlan areaView)
        {
            var c = new ModelCurve { Category = Category.Of(BuiltInCategory.OST_Lines), OwnerViewId = areaView.Id, Location = new LocationCurve(curve) };
            return Doc.AddElement(c);
        }
        /// <summary>An area at the point; its size is the smallest loop of the plan's boundary lines around the point.</summary>
        public Area NewArea(ViewPlan areaView, UV point)
        {
            var lines = Doc.AllElements.OfType<ModelCurve>().Where(m => m.OwnerViewId == areaView.Id).Select(m => m.GeometryCurve).ToList();
            double size = Loops(lines).Where(l => Polygon.Contains(l, point.U, point.V)).Select(Polygon.Area).DefaultIfEmpty(0).Min();
            var a = new Area { Category = Category.Of(BuiltInCategory.OST_Areas), LevelId = areaView.LevelId, OwnerViewId = areaView.Id, Location = new LocationPoint(new XYZ(point.U, point.V, 0)) };
            a.AddParameter(BuiltInParameter.ROOM_AREA, size, true);
            a.AddParameter(BuiltInParameter.ROOM_NAME, "");
            a.AddParameter(BuiltInParameter.ROOM_NUMBER, "");
            return Doc.AddElement(a);
        }
        /// <summary>The closed chains of curves meeting end to end (each as its tessellated points).</summary>
        static List<List<XYZ>> Loops(List<Curve> curves)
        {
            var loops = new List<List<XYZ>>();
            var left = curves.ToList();
            while (left.Count > 0)
            {
                var c = left[0]; left.RemoveAt(0);
                var pts = c.Tessellate().ToList();
                while (!pts[0].IsAlmostEqualTo(pts[pts.Count - 1], 1e-6))
                {
                    var end = pts[pts.Count - 1];
                    var next = left.FirstOrDefault(n => n.GetEndPoint(0).IsAlmostEqualTo(end, 1e-6) || n.GetEndPoint(1).IsAlmostEqualTo(end, 1e-6));
                    if (next == null) break;
                    left.Remove(next);
                    var np = next.Tessellate().ToList();
                    if (!np[0].IsAlmostEqualTo(end, 1e-6)) np.Reverse();
                    pts.AddRange(np.Skip(1));
                }
                if (pts.Count > 3 && pts[0].IsAlmostEqualTo(pts[pts.Count - 1], 1e-6)) { pts.RemoveAt(pts.Count - 1); loops.Add(pts); }
            }
            return loops;
        }
    }
}
