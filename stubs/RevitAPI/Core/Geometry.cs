// Part of the Revit API stand-in: plain geometry, computed for real (internal units: feet, radians).
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public partial class XYZ
    {
        public XYZ() { }
        public XYZ(double x, double y, double z) { X = x; Y = y; Z = z; }
        public double X { get; } public double Y { get; } public double Z { get; }
        public double this[int i] => i == 0 ? X : i == 1 ? Y : Z;
        public static XYZ Zero => new XYZ(0, 0, 0);
        public static XYZ BasisX => new XYZ(1, 0, 0);
        public static XYZ BasisY => new XYZ(0, 1, 0);
        public static XYZ BasisZ => new XYZ(0, 0, 1);
        public XYZ Add(XYZ o) => new XYZ(X + o.X, Y + o.Y, Z + o.Z);
        public XYZ Subtract(XYZ o) => new XYZ(X - o.X, Y - o.Y, Z - o.Z);
        public XYZ Multiply(double d) => new XYZ(X * d, Y * d, Z * d);
        public XYZ Divide(double d) => new XYZ(X / d, Y / d, Z / d);
        public XYZ Negate() => new XYZ(-X, -Y, -Z);
        public double DotProduct(XYZ o) => X * o.X + Y * o.Y + Z * o.Z;
        public XYZ CrossProduct(XYZ o) => new XYZ(Y * o.Z - Z * o.Y, Z * o.X - X * o.Z, X * o.Y - Y * o.X);
        public double TripleProduct(XYZ b, XYZ c) => DotProduct(b.CrossProduct(c));
        public double GetLength() => Math.Sqrt(DotProduct(this));
        public XYZ Normalize() { var l = GetLength(); return l < 1e-12 ? Zero : Divide(l); }
        public double DistanceTo(XYZ o) => Subtract(o).GetLength();
        public bool IsZeroLength() => GetLength() < 1e-9;
        public bool IsAlmostEqualTo(XYZ o) => IsAlmostEqualTo(o, 1e-9);
        public bool IsAlmostEqualTo(XYZ o, double tol) => DistanceTo(o) <= tol;
        public double AngleTo(XYZ o) { var c = DotProduct(o) / (GetLength() * o.GetLength()); return Math.Acos(Math.Max(-1, Math.Min(1, c))); }
        public static XYZ operator +(XYZ a, XYZ b) => a.Add(b);
        public static XYZ operator -(XYZ a, XYZ b) => a.Subtract(b);
        public static XYZ operator -(XYZ a) => a.Negate();
        public static XYZ operator *(XYZ a, double d) => a.Multiply(d);
        public static XYZ operator *(double d, XYZ a) => a.Multiply(d);
        public static XYZ operator /(XYZ a, double d) => a.Divide(d);
        public override string ToString() => FormattableString.Invariant($"({X:0.#########}, {Y:0.#########}, {Z:0.#########})");
    }
    public partial class UV
    {
        public UV() { }
        public UV(double u, double v) { U = u; V = v; }
        public double U { get; } public double V { get; }
        public static UV Zero => new UV(0, 0);
        public UV Add(UV o) => new UV(U + o.U, V + o.V);
        public UV Subtract(UV o) => new UV(U - o.U, V - o.V);
        public double DistanceTo(UV o) => Math.Sqrt((U - o.U) * (U - o.U) + (V - o.V) * (V - o.V));
        public override string ToString() => FormattableString.Invariant($"({U}, {V})");
    }

    public abstract partial class APIObject : IDisposable { public void Dispose() { } public bool IsReadOnly => false; }
    public abstract partial class GeometryObject : APIObject { }

    /// <summary>
    /// Only three results exist here, while Revit's enum has more, such as Subset and Superset.
    /// </summary>
    public enum SetComparisonResult { Disjoint = 2, Overlap = 4, Equal = 64 }
    public partial class IntersectionResult
    {
        public XYZ XYZPoint { get; set; }
        public UV UVPoint { get; set; }
        public double Parameter { get; set; }
        public double Distance { get; set; }
    }
    public partial class IntersectionResultArray : RevitArray<IntersectionResult> { }

    public abstract partial class Curve : GeometryObject
    {
        public bool IsBound { get; protected set; } = true;
        public abstract XYZ GetEndPoint(int i);
        public XYZ EndPoint(int i) => GetEndPoint(i);
        public abstract double Length { get; }
        /// <summary>Point at a parameter: normalized 0..1 from end 0 to end 1, else the raw parameter (length along the curve).</summary>
        public XYZ Evaluate(double p, bool normalized) => At(normalized ? p : p / Length);
        protected abstract XYZ At(double t);
        /// <summary>
        /// Every curve but a line is cut into 16 segments of equal parameter (17 points) whatever
        /// its size, while Revit's tessellation follows a tolerance.
        /// </summary>
        public virtual IList<XYZ> Tessellate() => Enumerable.Range(0, 17).Select(i => At(i / 16.0)).ToList();
        public virtual IntersectionResult Project(XYZ p)
        {
            var pts = Enumerable.Range(0, 201).Select(i => i / 200.0).ToList();
            // The nearest of 201 samples is refined by 40 halving steps, so the projected point is
            // approximate, while Revit projects exactly.
            double best = pts.OrderBy(t => At(t).DistanceTo(p)).First(), step = 1 / 200.0;
            for (int k = 0; k < 40; k++) { step /= 2; foreach (var t in new[] { best - step, best + step }) if (t >= 0 && t <= 1 && At(t).DistanceTo(p) < At(best).DistanceTo(p)) best = t; }
            var q = At(best);
            return new IntersectionResult { XYZPoint = q, Parameter = best * Length, Distance = q.DistanceTo(p) };
        }
        public double Distance(XYZ p) => Project(p).Distance;
        public abstract Curve CreateTransformed(Transform t);
        public Reference Reference { get; set; }
        /// <summary>Lines are intersected for real; other curves by their tessellation.</summary>
        public SetComparisonResult Intersect(Curve other) => Intersect(other, out _);
        public SetComparisonResult Intersect(Curve other, out IntersectionResultArray results)
        {
            results = null;
            var a = Tessellate(); var b = other.Tessellate();
            var found = new IntersectionResultArray();
            for (int i = 0; i + 1 < a.Count; i++)
                for (int j = 0; j + 1 < b.Count; j++)
                {
                    var r = Line.SegmentIntersection(a[i], a[i + 1], b[j], b[j + 1], IsBound || i > 0 && i + 2 < a.Count, other.IsBound || j > 0 && j + 2 < b.Count);
                    if (r == null) continue;
                    if (double.IsNaN(r.X)) return SetComparisonResult.Equal;
                    if (!found.Any(f => f.XYZPoint.IsAlmostEqualTo(r, 1e-6))) found.Append(new IntersectionResult { XYZPoint = r, Parameter = Project(r).Parameter });
                }
            if (found.Size == 0) return SetComparisonResult.Disjoint;
            results = found;
            return SetComparisonResult.Overlap;
        }
    }
    public partial class Line : Curve
    {
        XYZ p0, p1;
        public static Line CreateBound(XYZ a, XYZ b)
        {
            // Only end points closer than 1e-6 ft are rejected, while Revit's short-curve
            // tolerance is much larger, about 1/32 inch.
            if (a.IsAlmostEqualTo(b, 1e-6)) throw new Autodesk.Revit.Exceptions.ArgumentsInconsistentException("Curve length is too small for Revit's tolerance.");
            return new Line { p0 = a, p1 = b };
        }
        public override XYZ GetEndPoint(int i) => i == 0 ? p0 : p1;
        public override double Length => p0.DistanceTo(p1);
        public XYZ Direction => (p1 - p0).Normalize();
        public XYZ Origin => p0;
        protected override XYZ At(double t) => p0 + (p1 - p0) * t;
        public override IList<XYZ> Tessellate() => new List<XYZ> { p0, p1 };
        public override IntersectionResult Project(XYZ p)
        {
            var d = p1 - p0; double t = (p - p0).DotProduct(d) / d.DotProduct(d);
            if (IsBound) t = Math.Max(0, Math.Min(1, t));
            var q = At(t);
            return new IntersectionResult { XYZPoint = q, Parameter = t * Length, Distance = q.DistanceTo(p) };
        }
        public override Curve CreateTransformed(Transform t) => new Line { p0 = t.OfPoint(p0), p1 = t.OfPoint(p1), IsBound = IsBound };
        /// <summary>Intersection of two segments (or lines when unbound); null when none; NaN point when they overlap.</summary>
        internal static XYZ SegmentIntersection(XYZ a0, XYZ a1, XYZ b0, XYZ b1, bool boundA, bool boundB)
        {
            XYZ da = a1 - a0, db = b1 - b0, w = b0 - a0, n = da.CrossProduct(db);
            double nn = n.DotProduct(n);
            if (nn < 1e-18)
            {
                if (w.CrossProduct(da).GetLength() > 1e-9) return null;
                double l = da.DotProduct(da), s0 = w.DotProduct(da) / l, s1 = (b1 - a0).DotProduct(da) / l;
                return Math.Max(s0, s1) < -1e-9 || Math.Min(s0, s1) > 1 + 1e-9 ? null : new XYZ(double.NaN, 0, 0);
            }
            double ta = w.CrossProduct(db).DotProduct(n) / nn, tb = w.CrossProduct(da).DotProduct(n) / nn;
            XYZ pa = a0 + da * ta, pb = b0 + db * tb;
            if (pa.DistanceTo(pb) > 1e-6) return null;
            if (boundA && (ta < -1e-9 || ta > 1 + 1e-9) || boundB && (tb < -1e-9 || tb > 1 + 1e-9)) return null;
            return pa;
        }
    }
    public partial class Arc : Curve
    {
        public XYZ Center { get; private set; }
        public double Radius { get; private set; }
        public XYZ XDirection { get; private set; }
        public XYZ YDirection { get; private set; }
        public XYZ Normal => XDirection.CrossProduct(YDirection);
        double a0, a1;
        /// <summary>
        /// Nothing checks the radius, the order of the angles or that the axes are perpendicular,
        /// all of which Revit rejects with an exception.
        /// </summary>
        public static Arc Create(XYZ center, double radius, double startAngle, double endAngle, XYZ xAxis, XYZ yAxis)
            => new Arc { Center = center, Radius = radius, a0 = startAngle, a1 = endAngle, XDirection = xAxis.Normalize(), YDirection = yAxis.Normalize() };
        public static Arc Create(Plane plane, double radius, double startAngle, double endAngle) => Create(plane.Origin, radius, startAngle, endAngle, plane.XVec, plane.YVec);
        /// <summary>The arc through end0, a point on it and end1.</summary>
        public static Arc Create(XYZ end0, XYZ end1, XYZ pointOnArc)
        {
            XYZ a = end0 - pointOnArc, b = end1 - pointOnArc, n = a.CrossProduct(b);
            if (n.GetLength() < 1e-12) throw new Autodesk.Revit.Exceptions.ArgumentException("The points are on one line.");
            var c = pointOnArc + (b * a.DotProduct(a) - a * b.DotProduct(b)).CrossProduct(n) / (2 * n.DotProduct(n));
            var z = n.Normalize().Negate(); var x = (end0 - c).Normalize(); var y = z.CrossProduct(x);
            double ang(XYZ p) { var v = p - c; var t = Math.Atan2(v.DotProduct(y), v.DotProduct(x)); return t < 0 ? t + 2 * Math.PI : t; }
            return new Arc { Center = c, Radius = (end0 - c).GetLength(), XDirection = x, YDirection = y, a0 = 0, a1 = ang(end1) };
        }
        /// <summary>
        /// Evaluate maps a raw parameter p to t = p / Length, so for an arc p is a distance along
        /// it, and Project reports a distance too; in Revit an arc's raw parameter is an angle.
        /// </summary>
        protected override XYZ At(double t) { var a = a0 + (a1 - a0) * t; return Center + XDirection * (Radius * Math.Cos(a)) + YDirection * (Radius * Math.Sin(a)); }
        public override XYZ GetEndPoint(int i) => At(i);
        public override double Length => Radius * Math.Abs(a1 - a0);
        /// <summary>
        /// The radius is copied unchanged and the axes are not renormalized, so a scaling transform
        /// moves the centre but leaves the arc's size as it was, unlike Revit.
        /// </summary>
        public override Curve CreateTransformed(Transform t) => new Arc { Center = t.OfPoint(Center), Radius = Radius, a0 = a0, a1 = a1, XDirection = t.OfVector(XDirection), YDirection = t.OfVector(YDirection) };
    }

    public partial class Transform
    {
        public XYZ Origin { get; set; } = XYZ.Zero;
        public XYZ BasisX { get; set; } = XYZ.BasisX;
        public XYZ BasisY { get; set; } = XYZ.BasisY;
        public XYZ BasisZ { get; set; } = XYZ.BasisZ;
        public Transform() { }
        public Transform(Transform t) { Origin = t.Origin; BasisX = t.BasisX; BasisY = t.BasisY; BasisZ = t.BasisZ; }
        public static Transform Identity => new Transform();
        public static Transform CreateTranslation(XYZ v) => new Transform { Origin = v };
        /// <summary>Rotation by angle (radians, right hand) about an axis through a point.</summary>
        public static Transform CreateRotationAtPoint(XYZ axis, double angle, XYZ origin)
        {
            var k = axis.Normalize(); double c = Math.Cos(angle), s = Math.Sin(angle);
            XYZ rot(XYZ v) => v * c + k.CrossProduct(v) * s + k * (k.DotProduct(v) * (1 - c));
            var t = new Transform { BasisX = rot(XYZ.BasisX), BasisY = rot(XYZ.BasisY), BasisZ = rot(XYZ.BasisZ) };
            t.Origin = origin - t.OfVector(origin);
            return t;
        }
        public XYZ OfVector(XYZ v) => BasisX * v.X + BasisY * v.Y + BasisZ * v.Z;
        public XYZ OfPoint(XYZ p) => Origin + OfVector(p);
        public Transform Multiply(Transform r) => new Transform { Origin = OfPoint(r.Origin), BasisX = OfVector(r.BasisX), BasisY = OfVector(r.BasisY), BasisZ = OfVector(r.BasisZ) };
        public static Transform operator *(Transform a, Transform b) => a.Multiply(b);
        public Transform Inverse
        {
            get
            {   // orthonormal inverse plus general 3x3 inverse for scaled bases
                XYZ x = BasisX, y = BasisY, z = BasisZ; double det = x.TripleProduct(y, z);
                var ix = y.CrossProduct(z) / det; var iy = z.CrossProduct(x) / det; var iz = x.CrossProduct(y) / det;
                var t = new Transform { BasisX = new XYZ(ix.X, iy.X, iz.X), BasisY = new XYZ(ix.Y, iy.Y, iz.Y), BasisZ = new XYZ(ix.Z, iy.Z, iz.Z) };
                t.Origin = t.OfVector(Origin).Negate();
                return t;
            }
        }
    }
    public partial class Plane : GeometryObject
    {
        public XYZ Origin { get; set; } = XYZ.Zero;
        public XYZ Normal { get; set; } = XYZ.BasisZ;
        public XYZ XVec { get; set; } = XYZ.BasisX;
        public XYZ YVec { get; set; } = XYZ.BasisY;
        public Plane() { }
        public Plane(XYZ normal, XYZ origin) { var p = CreateByNormalAndOrigin(normal, origin); Origin = p.Origin; Normal = p.Normal; XVec = p.XVec; YVec = p.YVec; }
        public static Plane CreateByNormalAndOrigin(XYZ normal, XYZ origin)
        {
            var n = normal.Normalize();
            var x = (Math.Abs(n.Z) > 0.9 ? XYZ.BasisX : XYZ.BasisZ.CrossProduct(n)).Normalize();
            return new Plane { Origin = origin, Normal = n, XVec = x, YVec = n.CrossProduct(x) };
        }
        public static Plane CreateByOriginAndBasis(XYZ origin, XYZ x, XYZ y) => new Plane { Origin = origin, XVec = x.Normalize(), YVec = y.Normalize(), Normal = x.CrossProduct(y).Normalize() };
        public static Plane Create(Frame f) => CreateByOriginAndBasis(f.Origin, f.BasisX, f.BasisY);
        public void Project(XYZ p, out UV uv, out double distance) { var v = p - Origin; uv = new UV(v.DotProduct(XVec), v.DotProduct(YVec)); distance = Math.Abs(v.DotProduct(Normal)); }
    }
    public partial class Frame
    {
        public Frame() { }
        public Frame(XYZ origin, XYZ x, XYZ y, XYZ z) { Origin = origin; BasisX = x; BasisY = y; BasisZ = z; }
        public XYZ Origin { get; set; } = XYZ.Zero;
        public XYZ BasisX { get; set; } = XYZ.BasisX; public XYZ BasisY { get; set; } = XYZ.BasisY; public XYZ BasisZ { get; set; } = XYZ.BasisZ;
    }
    public partial class BoundingBoxXYZ : APIObject
    {
        public XYZ Min { get; set; } = XYZ.Zero;
        public XYZ Max { get; set; } = XYZ.Zero;
        public Transform Transform { get; set; } = Transform.Identity;
        public bool Enabled { get; set; } = true;
        internal static BoundingBoxXYZ Around(IEnumerable<XYZ> pts, double pad = 0)
        {
            var l = pts.ToList();
            return new BoundingBoxXYZ { Min = new XYZ(l.Min(p => p.X) - pad, l.Min(p => p.Y) - pad, l.Min(p => p.Z) - pad), Max = new XYZ(l.Max(p => p.X) + pad, l.Max(p => p.Y) + pad, l.Max(p => p.Z) + pad) };
        }
        /// <summary>The box around the boxes (nulls left out); null when there are none.</summary>
        internal static BoundingBoxXYZ AroundBoxes(IEnumerable<BoundingBoxXYZ> boxes)
        {
            var corners = boxes.Where(b => b != null).SelectMany(b => new[] { b.Min, b.Max }).ToList();
            return corners.Count == 0 ? null : Around(corners);
        }
    }
    public partial class BoundingBoxUV { public BoundingBoxUV() { } public BoundingBoxUV(double u0, double v0, double u1, double v1) { Min = new UV(u0, v0); Max = new UV(u1, v1); } public UV Min { get; set; } public UV Max { get; set; } }

    public partial class Location : APIObject
    {
        public Element Owner { get; internal set; }
        public virtual bool Move(XYZ v) => false;
        public virtual bool Rotate(Line axis, double angle) => false;
        internal virtual BoundingBoxXYZ Box() => null;
        protected void Changing(Action undo) => Owner?.Changing(undo);
    }
    public partial class LocationPoint : Location
    {
        XYZ point = XYZ.Zero; double rotation;
        public LocationPoint() { }
        public LocationPoint(XYZ p, double rotation = 0) { point = p; this.rotation = rotation; }
        public XYZ Point { get => point; set { var o = point; Changing(() => point = o); point = value; } }
        public double Rotation { get => rotation; set { var o = rotation; Changing(() => rotation = o); rotation = value; } }
        public override bool Move(XYZ v) { Point = point + v; return true; }
        public override bool Rotate(Line axis, double angle)
        {
            var t = Transform.CreateRotationAtPoint(axis.Direction, angle, axis.Origin);
            var o = point; var r = rotation; Changing(() => { point = o; rotation = r; });
            point = t.OfPoint(point); rotation += angle; return true;
        }
        /// <summary>
        /// A point-based element's box is a 1-foot cube centred on its point (0.5 ft each way),
        /// whatever its shape, while Revit fits the box to the geometry.
        /// </summary>
        internal override BoundingBoxXYZ Box() => BoundingBoxXYZ.Around(new[] { point }, 0.5);
    }
    public partial class LocationCurve : Location
    {
        Curve curve;
        public LocationCurve() { }
        public LocationCurve(Curve c) { curve = c; }
        public Curve Curve { get => curve; set { var o = curve; Changing(() => curve = o); curve = value; } }
        public override bool Move(XYZ v) { Curve = curve.CreateTransformed(Transform.CreateTranslation(v)); return true; }
        public override bool Rotate(Line axis, double angle) { Curve = curve.CreateTransformed(Transform.CreateRotationAtPoint(axis.Direction, angle, axis.Origin)); return true; }
        /// <summary>
        /// The box is the tessellation points padded by 0.25 ft, not a box fitted to the curve as
        /// in Revit.
        /// </summary>
        internal override BoundingBoxXYZ Box() => BoundingBoxXYZ.Around(curve.Tessellate(), 0.25);
    }
}
namespace Autodesk.Revit.Exceptions
{
    public partial class ArgumentsInconsistentException : ArgumentException { public ArgumentsInconsistentException(string m) : base(m) { } }
}
