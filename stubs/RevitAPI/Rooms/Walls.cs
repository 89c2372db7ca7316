// Part of the Revit API stand-in (the CAD host is not rebuilt): walls as solids and ray casts against them.
// The stand-in's simple model: a straight wall is a box along its location line (its width across, from its base
// offset up its height, 10 ft when none is given); each door or window hosted in it cuts an opening of its width and
// height through the wall, from its location point up; a door or window with a DOOR_THICKNESS is a panel of that
// thickness in the middle of the wall. Rays (ReferenceIntersector) hit the faces of these boxes.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    /// <summary>Stand-in: a straight wall's frame: s along the wall from its start, t across it (left of its direction), z up.</summary>
    internal class WallBox
    {
        public XYZ O, D, N; public double Length, HalfWidth, Z0, Z1;
        public static WallBox Of(Wall w)
        {
            if (!((w.Location as LocationCurve)?.Curve is Line l)) return null;
            double z0 = l.GetEndPoint(0).Z + (w.get_Parameter(BuiltInParameter.WALL_BASE_OFFSET)?.AsDouble() ?? 0);
            return new WallBox { O = l.GetEndPoint(0), D = l.Direction, N = new XYZ(-l.Direction.Y, l.Direction.X, 0), Length = l.Length, HalfWidth = w.Width / 2, Z0 = z0, Z1 = z0 + (w.get_Parameter(BuiltInParameter.WALL_USER_HEIGHT_PARAM)?.AsDouble() ?? 10) };
        }
        public XYZ World(double s, double t, double z) { var p = O + D * s + N * t; return new XYZ(p.X, p.Y, z); }
        public double S(XYZ p) => (p - O).DotProduct(D);
        public double T(XYZ p) => (p - O).DotProduct(N);
        public BoundingBoxXYZ Box(double s0, double s1, double t0, double t1, double z0, double z1) =>
            BoundingBoxXYZ.Around(new[] { World(s0, t0, z0), World(s1, t0, z0), World(s0, t1, z0), World(s1, t1, z1) });
        /// <summary>Where a ray runs inside the box s0..s1, t0..t1, z0..z1 (parameters along the ray), or null.</summary>
        public double[] Inside(XYZ origin, XYZ dir, double s0, double s1, double t0, double t1, double z0, double z1)
        {
            double a = double.NegativeInfinity, b = double.PositiveInfinity;
            bool Slab(double o, double d, double lo, double hi)
            {
                if (Math.Abs(d) < 1e-12) return o >= lo && o <= hi;
                double u = (lo - o) / d, v = (hi - o) / d;
                a = Math.Max(a, Math.Min(u, v)); b = Math.Min(b, Math.Max(u, v));
                return a < b;
            }
            return Slab(S(origin), dir.DotProduct(D), s0, s1) && Slab(T(origin), dir.DotProduct(N), t0, t1) && Slab(origin.Z, dir.Z, z0, z1) ? new[] { a, b } : null;
        }
    }

    public partial class Wall
    {
        /// <summary>The family instances (doors, windows) hosted in the wall.</summary>
        IEnumerable<FamilyInstance> Inserts => Document.AllElements.OfType<FamilyInstance>().Where(f => f.HostId == Id);
        public IList<ElementId> FindInserts(bool addRectOpenings, bool includeShadows, bool includeEmbeddedWalls, bool includeSharedEmbeddedInserts) => Inserts.Select(f => f.Id).ToList();
        public override BoundingBoxXYZ get_BoundingBox(View view) => WallBox.Of(this) is WallBox b ? b.Box(0, b.Length, -b.HalfWidth, b.HalfWidth, b.Z0, b.Z1) : base.get_BoundingBox(view);
        /// <summary>A straight wall's geometry: its box as a solid of six faces.</summary>
        public override GeometryElement get_Geometry(Options o)
        {
            var b = WallBox.Of(this);
            if (b == null) return base.get_Geometry(o);
            var s = new Solid();
            foreach (var (origin, normal) in new[] { (b.World(0, 0, b.Z0), b.D.Negate()), (b.World(b.Length, 0, b.Z0), b.D), (b.World(0, b.HalfWidth, b.Z0), b.N), (b.World(0, -b.HalfWidth, b.Z0), b.N.Negate()), (b.World(0, 0, b.Z0), XYZ.BasisZ.Negate()), (b.World(0, 0, b.Z1), XYZ.BasisZ) })
                s.Faces.Append(new PlanarFace { Origin = origin, FaceNormal = normal, Reference = new Reference(this) { ElementReferenceType = ElementReferenceType.REFERENCE_TYPE_SURFACE } });
            return new GeometryElement(new GeometryObject[] { s });
        }
        /// <summary>Where a ray runs inside the wall: its box less the openings of its doors and windows.</summary>
        internal List<double[]> RayInside(XYZ origin, XYZ dir)
        {
            var b = WallBox.Of(this);
            var box = b?.Inside(origin, dir, 0, b.Length, -b.HalfWidth, b.HalfWidth, b.Z0, b.Z1);
            var parts = new List<double[]>();
            if (box == null) return parts;
            parts.Add(box);
            foreach (var f in Inserts)
            {
                var cut = f.Opening(b) is double[] o ? b.Inside(origin, dir, o[0], o[1], -b.HalfWidth - 1, b.HalfWidth + 1, o[2], o[3]) : null;
                if (cut == null) continue;
                parts = parts.SelectMany(p => cut[1] <= p[0] || cut[0] >= p[1] ? new[] { p } : new[] { new[] { p[0], cut[0] }, new[] { cut[1], p[1] } }.Where(q => q[1] - q[0] > 1e-9)).ToList();
            }
            return parts;
        }
    }

    public partial class FamilyInstance
    {
        double Size(BuiltInParameter door, BuiltInParameter window) =>
            (get_Parameter(door) ?? get_Parameter(window) ?? Symbol?.get_Parameter(door) ?? Symbol?.get_Parameter(window))?.AsDouble() ?? 0;
        /// <summary>Stand-in: the opening it cuts in its wall, in the wall's frame: s0, s1, z0, z1 (null without a width).</summary>
        internal double[] Opening(WallBox b)
        {
            double w = Size(BuiltInParameter.DOOR_WIDTH, BuiltInParameter.WINDOW_WIDTH);
            if (b == null || w <= 0 || !(Location is LocationPoint p)) return null;
            double s = b.S(p.Point);
            return new[] { s - w / 2, s + w / 2, p.Point.Z, p.Point.Z + Size(BuiltInParameter.DOOR_HEIGHT, BuiltInParameter.WINDOW_HEIGHT) };
        }
        WallBox HostBox => Host is Wall w ? WallBox.Of(w) : null;
        public override BoundingBoxXYZ get_BoundingBox(View view) => HostBox is WallBox b && Opening(b) is double[] o ? b.Box(o[0], o[1], -b.HalfWidth, b.HalfWidth, o[2], o[3]) : base.get_BoundingBox(view);
        /// <summary>A door or window in a wall: its plan outline (the opening through the wall) as symbol lines.</summary>
        public override GeometryElement get_Geometry(Options o)
        {
            var b = HostBox; var op = Opening(b);
            if (op == null) return base.get_Geometry(o);
            var c = new[] { b.World(op[0], -b.HalfWidth, op[2]), b.World(op[1], -b.HalfWidth, op[2]), b.World(op[1], b.HalfWidth, op[2]), b.World(op[0], b.HalfWidth, op[2]) };
            return new GeometryElement(new GeometryObject[] { new GeometryInstance { SymbolGeometry = new GeometryElement(Polygon.Edges(c)) } });
        }
        /// <summary>Where a ray runs inside its panel (DOOR_THICKNESS thick, in the middle of the wall), or null.</summary>
        internal double[] RayInside(XYZ origin, XYZ dir)
        {
            var b = HostBox; var op = Opening(b);
            double th = (get_Parameter(BuiltInParameter.DOOR_THICKNESS) ?? Symbol?.get_Parameter(BuiltInParameter.DOOR_THICKNESS))?.AsDouble() ?? 0;
            return op == null || th <= 0 ? null : b.Inside(origin, dir, op[0], op[1], -th / 2, th / 2, op[2], op[3]);
        }
    }

    public partial class LocationCurve
    {
        /// <summary>The walls whose location lines end where this one's end is (itself included).</summary>
        public ElementArray get_ElementsAtJoin(int end)
        {
            var a = new ElementArray();
            var p = Curve.GetEndPoint(end);
            foreach (var w in Owner.Document.AllElements.OfType<Wall>())
                if ((w.Location as LocationCurve)?.Curve is Curve c && (c.GetEndPoint(0).IsAlmostEqualTo(p, 1e-6) || c.GetEndPoint(1).IsAlmostEqualTo(p, 1e-6))) a.Append(w);
            return a;
        }
    }

    public partial class ReferenceWithContext
    {
        internal Reference Reference;
        public double Proximity { get; internal set; }
        public Reference GetReference() => Reference;
    }
    /// <summary>Casts rays against the stand-in's walls and door/window panels: every face crossed ahead of the origin.</summary>
    public partial class ReferenceIntersector
    {
        readonly View3D view;
        public ReferenceIntersector(View3D view) { this.view = view; }
        public IList<ReferenceWithContext> Find(XYZ origin, XYZ direction)
        {
            var dir = direction.Normalize();
            var hits = new List<ReferenceWithContext>();
            void Hit(Element e, double t) { if (t > 1e-9) hits.Add(new ReferenceWithContext { Proximity = t, Reference = new Reference(e) { GlobalPoint = origin + dir * t, ElementReferenceType = ElementReferenceType.REFERENCE_TYPE_SURFACE } }); }
            foreach (var e in view.Document.AllElements)
            {
                if (e is Wall w) foreach (var part in w.RayInside(origin, dir)) { Hit(w, part[0]); Hit(w, part[1]); }
                else if (e is FamilyInstance f && f.RayInside(origin, dir) is double[] p) { Hit(f, p[0]); Hit(f, p[1]); }
            }
            return hits.OrderBy(h => h.Proximity).ToList();
        }
    }
}
