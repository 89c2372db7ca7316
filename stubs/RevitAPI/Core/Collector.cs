// Part of the Revit API stand-in: FilteredElementCollector and the element filters, over the in-memory document.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public abstract partial class ElementFilter
    {
        protected ElementFilter(bool inverted = false) { Inverted = inverted; }
        public bool Inverted { get; }
        protected abstract bool Passes(Element e);
        public bool PassesFilter(Element e) => Passes(e) != Inverted;
        public bool PassesFilter(Document d, ElementId id) => PassesFilter(d.GetElement(id));
        internal bool PassesElement(Element e) => PassesFilter(e);
    }
    public abstract partial class ElementQuickFilter : ElementFilter { protected ElementQuickFilter(bool inv) : base(inv) { } }
    public abstract partial class ElementSlowFilter : ElementFilter { protected ElementSlowFilter(bool inv) : base(inv) { } }
    public partial class ElementClassFilter : ElementQuickFilter
    {
        readonly Type type;
        public ElementClassFilter(Type t, bool inverted = false) : base(inverted) { type = t; }
        /// <summary>
        /// Any type is accepted here, matched with IsInstanceOfType; Revit throws an
        /// ArgumentException for API-only classes such as Room, which need RoomFilter or a
        /// SpatialElement class filter instead.
        /// </summary>
        protected override bool Passes(Element e) => type.IsInstanceOfType(e);
    }
    public partial class ElementCategoryFilter : ElementQuickFilter
    {
        readonly ElementId cat;
        public ElementCategoryFilter(BuiltInCategory c, bool inverted = false) : base(inverted) { cat = new ElementId(c); }
        public ElementCategoryFilter(ElementId c, bool inverted = false) : base(inverted) { cat = c; }
        protected override bool Passes(Element e) => e.Category?.Id == cat;
    }
    public partial class ElementIsElementTypeFilter : ElementQuickFilter
    {
        public ElementIsElementTypeFilter(bool inverted = false) : base(inverted) { }
        protected override bool Passes(Element e) => e is ElementType;
    }
    public partial class Outline
    {
        public Outline(XYZ min, XYZ max) { MinimumPoint = min; MaximumPoint = max; }
        public XYZ MinimumPoint { get; set; }
        public XYZ MaximumPoint { get; set; }
        public bool Intersects(Outline o, double tol) => MinimumPoint.X <= o.MaximumPoint.X + tol && o.MinimumPoint.X <= MaximumPoint.X + tol && MinimumPoint.Y <= o.MaximumPoint.Y + tol && o.MinimumPoint.Y <= MaximumPoint.Y + tol && MinimumPoint.Z <= o.MaximumPoint.Z + tol && o.MinimumPoint.Z <= MaximumPoint.Z + tol;
    }
    /// <summary>Passes elements whose bounding box (from their location) meets the outline.</summary>
    public partial class BoundingBoxIntersectsFilter : ElementQuickFilter
    {
        readonly Outline outline; readonly double tol;
        public BoundingBoxIntersectsFilter(Outline o, bool inverted = false) : this(o, 0, inverted) { }
        public BoundingBoxIntersectsFilter(Outline o, double tolerance, bool inverted = false) : base(inverted) { outline = o; tol = tolerance; }
        protected override bool Passes(Element e) { var b = e.get_BoundingBox(null); return b != null && outline.Intersects(new Outline(b.Min, b.Max), tol); }
    }
    public abstract partial class ElementLogicalFilter : ElementFilter
    {
        protected readonly List<ElementFilter> Filters;
        protected ElementLogicalFilter(IEnumerable<ElementFilter> f) { Filters = f.ToList(); }
    }
    public partial class LogicalOrFilter : ElementLogicalFilter
    {
        public LogicalOrFilter(ElementFilter a, ElementFilter b) : base(new[] { a, b }) { }
        public LogicalOrFilter(IList<ElementFilter> f) : base(f) { }
        protected override bool Passes(Element e) => Filters.Any(f => f.PassesFilter(e));
    }
    public partial class LogicalAndFilter : ElementLogicalFilter
    {
        public LogicalAndFilter(ElementFilter a, ElementFilter b) : base(new[] { a, b }) { }
        public LogicalAndFilter(IList<ElementFilter> f) : base(f) { }
        protected override bool Passes(Element e) => Filters.All(f => f.PassesFilter(e));
    }

    public partial class FilteredElementCollector : IEnumerable<Element>
    {
        readonly Document doc;
        IEnumerable<Element> items;
        /// <summary>
        /// Starts from every element, and reading it with no filter applied returns them all here;
        /// Revit throws an InvalidOperationException when a collector with no filter is iterated or
        /// read.
        /// </summary>
        public FilteredElementCollector(Document d) { doc = d; items = d.AllElements; }
        public FilteredElementCollector(Document d, ICollection<ElementId> ids) { doc = d; items = ids.Select(d.GetElement).Where(e => e != null); }
        /// <summary>Elements visible in a view: the stand-in's view shows every model element and its own annotations
        /// (a legend, drafting view, sheet or schedule only its own).</summary>
        public FilteredElementCollector(Document d, ElementId viewId)
        {
            doc = d;
            // An id that is not a view gives a null type, so it is treated like a model view and
            // gets every model element; Revit throws an ArgumentException for an id that is not a
            // view.
            var t = (d.GetElement(viewId) as View)?.ViewType;
            bool model = !(t == ViewType.Legend || t == ViewType.DraftingView || t == ViewType.DrawingSheet || t == ViewType.Schedule);
            items = d.AllElements.Where(e => !(e is ElementType) && !(e is View) && (model && e.OwnerViewId == ElementId.InvalidElementId || e.OwnerViewId == viewId));
        }
        FilteredElementCollector Where(Func<Element, bool> f) { items = items.Where(f).ToList(); return this; }
        public FilteredElementCollector WherePasses(ElementFilter f) => Where(f.PassesFilter);
        /// <summary>
        /// Takes any type directly, like ElementClassFilter here, so the Revit restriction on
        /// API-only classes such as Room is not enforced.
        /// </summary>
        public FilteredElementCollector OfClass(Type t) => Where(t.IsInstanceOfType);
        public FilteredElementCollector OfCategory(BuiltInCategory c) => WherePasses(new ElementCategoryFilter(c));
        public FilteredElementCollector WhereElementIsElementType() => Where(e => e is ElementType);
        public FilteredElementCollector Excluding(ICollection<ElementId> ids) => Where(e => !ids.Contains(e.Id));
        public IList<Element> ToElements() => items.ToList();
        public ICollection<ElementId> ToElementIds() => items.Select(e => e.Id).ToList();
        public IEnumerator<Element> GetEnumerator() => items.ToList().GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
}
namespace Autodesk.Revit.DB.Architecture
{
    public partial class RoomFilter : ElementSlowFilter { public RoomFilter() : base(false) { } protected override bool Passes(Element e) => e is Room; }
}
namespace Autodesk.Revit.DB.Mechanical
{
    public partial class SpaceFilter : ElementSlowFilter { public SpaceFilter() : base(false) { } protected override bool Passes(Element e) => e is Space; }
}
