// Part of the Revit API stand-in: geometry objects of elements. The stand-in's element geometry is its location
// curve (or nothing); an area that needs solids or faces adds them in its own files.
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public enum ViewDetailLevel { Undefined, Coarse, Medium, Fine }
    public partial class Options
    {
        public bool ComputeReferences { get; set; }
        public bool IncludeNonVisibleObjects { get; set; }
        public ViewDetailLevel DetailLevel { get; set; } = ViewDetailLevel.Medium;
        public View View { get; set; }
    }
    public partial class GeometryElement : GeometryObject, IEnumerable<GeometryObject>
    {
        internal readonly List<GeometryObject> Items = new List<GeometryObject>();
        public GeometryElement() { }
        public GeometryElement(IEnumerable<GeometryObject> items) { Items.AddRange(items); }
        public IEnumerator<GeometryObject> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
        /// <summary>2012 form: For Each o In geomElem.Objects.</summary>
        public GeometryObjectArray Objects { get { var a = new GeometryObjectArray(); foreach (var o in Items) a.Append(o); return a; } }
    }
    public partial class GeometryObjectArray : RevitArray<GeometryObject> { }
    public partial class GeometryInstance : GeometryObject
    {
        public Transform Transform { get; set; } = Transform.Identity;
        public GeometryElement SymbolGeometry { get; set; } = new GeometryElement();
    }
    public partial class Solid : GeometryObject { public FaceArray Faces { get; } = new FaceArray(); public EdgeArray Edges { get; } = new EdgeArray(); }
    public partial class Face : GeometryObject { public double Area { get; set; } public Reference Reference { get; set; } }
    public partial class PlanarFace : Face { public XYZ FaceNormal { get; set; } = XYZ.BasisZ; public XYZ Origin { get; set; } = XYZ.Zero; }
    public partial class Edge : GeometryObject { public Curve Curve { get; set; } public Reference Reference { get; set; } }
    public partial class Mesh : GeometryObject { }
    public partial class Point : GeometryObject { public XYZ Coord { get; set; } }
    public partial class FaceArray : RevitArray<Face> { }
    public partial class EdgeArray : RevitArray<Edge> { }
    public partial class Element
    {
        /// <summary>The element's geometry: its location curve.</summary>
        public virtual GeometryElement get_Geometry(Options o) => new GeometryElement((Location as LocationCurve)?.Curve is Curve c ? new GeometryObject[] { c } : new GeometryObject[0]);
        /// <summary>
        /// The options are ignored, and the geometry is only the location curve or nothing, unlike
        /// Revit, where the options' view and detail level shape the solids and instances returned.
        /// </summary>
        public GeometryElement Geometry(Options o) => get_Geometry(o);
    }
}
