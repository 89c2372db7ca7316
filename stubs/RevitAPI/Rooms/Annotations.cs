// Part of the Revit API stand-in (the CAD host is not rebuilt): dimensions, tags, text notes, detail curves, type
// duplication, family loading and the view calls the wall and room commands make.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;

namespace Autodesk.Revit.DB
{
    public partial class Dimension
    {
        /// <summary>The dimension line (Location.Move moves it).</summary>
        public Curve Curve => (Location as LocationCurve)?.Curve;
        public ReferenceArray References { get; } = new ReferenceArray();
        /// <summary>A one-segment dimension's length: between its references' points, measured along its line; null for more segments.</summary>
        public double? Value
        {
            get
            {
                if (References.Size != 2 || !(Curve is Line l)) return null;
                return Math.Abs((References.get_Item(1).GlobalPoint - References.get_Item(0).GlobalPoint).DotProduct(l.Direction));
            }
        }
    }
    public partial class DetailCurve
    {
        /// <summary>The line styles this curve may take: the graphics styles of the document.</summary>
        public ICollection<ElementId> GetLineStyleIds() => Document.AllElements.OfType<GraphicsStyle>().Select(g => g.Id).ToList();
    }
    public partial class View
    {
        /// <summary>Shows the view's work plane; a view with none has nothing to show.</summary>
        public void ShowActiveWorkPlane() { if (SketchPlane == null) throw new Autodesk.Revit.Exceptions.InvalidOperationException("The view has no work plane."); }
    }
    public partial class Document
    {
        /// <summary>Loads a family file; the stand-in reads no .rfa, so a missing file loads nothing.</summary>
        public bool LoadFamily(string path) => false;
    }
}

namespace Autodesk.Revit.UI
{
    public partial class UIDocument
    {
        public void ShowElements(Element e) { }
    }
}

namespace Autodesk.Revit.Creation
{
    public partial class Document
    {
        public Autodesk.Revit.DB.Dimension NewDimension(View view, Line line, ReferenceArray references)
        {
            if (references.Size < 2) throw new Autodesk.Revit.Exceptions.ArgumentException("A dimension needs at least two references.");
            var d = new Autodesk.Revit.DB.Dimension { Category = Category.Of(BuiltInCategory.OST_Dimensions), OwnerViewId = view.Id, Location = new LocationCurve(line) };
            foreach (Reference r in references) d.References.Append(r);
            return Doc.AddElement(d);
        }
        public IndependentTag NewTag(View view, Element element, bool addLeader, TagMode mode, TagOrientation orientation, XYZ point)
        {
            var c = element.Category?.BuiltInCategory == BuiltInCategory.OST_Doors ? BuiltInCategory.OST_DoorTags : element.Category?.BuiltInCategory == BuiltInCategory.OST_Windows ? BuiltInCategory.OST_WindowTags : BuiltInCategory.OST_GenericAnnotation;
            return Doc.AddElement(new IndependentTag { Category = Category.Of(c), OwnerViewId = view.Id, TaggedLocalElementId = element.Id, Location = new LocationPoint(point) });
        }
    }
}
