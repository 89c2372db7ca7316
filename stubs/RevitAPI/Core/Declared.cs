// Part of the Revit API stand-in: types the add-ins name whose members belong to one area (MEP, rooms, schedules,
// export...). Declared here with their namespace and base; each area adds their members in its own partial files.
// Enums hold every value the add-ins use.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public enum ExportColumnHeaders { None, OneRow, MultipleRows }
    public enum ExportTextQualifier { None, DoubleQuote }
    public enum TagMode { TM_ADDBY_CATEGORY }
    public enum TagOrientation { Horizontal, Vertical }
    public enum ViewDuplicateOption { Duplicate, WithDetailing }
    public enum PropOverrideMode { ByEntity, ByLayer, NewLayer }
    public enum LineScaling { ModelSpace, PaperSpace, ViewScale }
    public enum SolidGeometry { Polymesh, ACIS }
    /// <summary>2012 name of ViewDetailLevel (same values).</summary>
    public enum DetailLevels { Undefined, Coarse, Medium, Fine }

    public partial class Color
    {
        public Color(byte red, byte green, byte blue) { Red = red; Green = green; Blue = blue; }
        public byte Red { get; set; } public byte Green { get; set; } public byte Blue { get; set; }
    }
    public partial class LinkElementId { public LinkElementId(ElementId id) { HostElementId = id; } public ElementId HostElementId { get; } }
    public partial class FailureDefinitionId { public FailureDefinitionId(Guid g) { Guid = g; } public Guid Guid { get; } public override bool Equals(object o) => o is FailureDefinitionId f && f.Guid == Guid; public override int GetHashCode() => Guid.GetHashCode(); public static bool operator ==(FailureDefinitionId a, FailureDefinitionId b) => Equals(a, b); public static bool operator !=(FailureDefinitionId a, FailureDefinitionId b) => !Equals(a, b); }
    public static partial class BuiltInFailures
    {
        public static partial class GroupFailures { public static FailureDefinitionId AtomViolationWhenOnePlaceInstance { get; } = new FailureDefinitionId(new Guid("00000000-0000-0000-0001-000000000001")); }
    }
    public partial class FailureMessageAccessor { public FailureDefinitionId FailureDefinitionId { get; set; } public FailureDefinitionId GetFailureDefinitionId() => FailureDefinitionId; }

    public partial class ViewFamilyType : ElementType { public ViewFamily ViewFamily { get; set; } }
    public partial class ScheduleSheetInstance : Element { }
    public partial class ScheduleFieldId { public ScheduleFieldId(int i) { IntegerValue = i; } public int IntegerValue { get; } }
    public partial class SchedulableField : APIObject { }
    public partial class TableMergedCell { }
    public partial class ViewScheduleExportOptions { public ExportColumnHeaders ColumnHeaders { get; set; } = ExportColumnHeaders.OneRow; public ExportTextQualifier TextQualifier { get; set; } = ExportTextQualifier.DoubleQuote; public string FieldDelimiter { get; set; } = "\t"; public bool HeadersFootersBlanks { get; set; } = true; public bool Title { get; set; } = true; }
    public partial class ReferenceIntersector { }
    public partial class ReferenceWithContext { }
    public partial class BoundarySegment { }
    public partial class SpatialElementBoundaryOptions { }
    public partial class SpatialElementGeometryCalculator { }
    public partial class SpatialElementGeometryResults { }
    public partial class SpatialElementBoundarySubface { }
    public partial class DWGExportOptions { }
    public partial class PrintManager { }
    public partial class EdgeArrayArray : RevitArray<EdgeArray> { }
    public partial class PhaseArray : RevitArray<Phase> { }
    /// <summary>A spline through its control points (the stand-in follows the polyline of the points).</summary>
    public partial class HermiteSpline : Curve
    {
        public IList<XYZ> ControlPoints { get; private set; } = new List<XYZ>();
        /// <summary>
        /// The periodic argument is ignored, so the curve always runs open from the first point to
        /// the last; Revit builds a closed curve when it is true.
        /// </summary>
        public static HermiteSpline Create(IList<XYZ> points, bool periodic) => new HermiteSpline { ControlPoints = points.ToList() };
        /// <summary>
        /// Any index other than 0 gives the last point here; Revit accepts only 0 or 1 and throws
        /// otherwise.
        /// </summary>
        public override XYZ GetEndPoint(int i) => i == 0 ? ControlPoints[0] : ControlPoints[ControlPoints.Count - 1];
        public override double Length => Enumerable.Range(1, ControlPoints.Count - 1).Sum(i => ControlPoints[i].DistanceTo(ControlPoints[i - 1]));
        protected override XYZ At(double t)
        {
            double d = t * Length;
            for (int i = 1; i < ControlPoints.Count; i++) { var l = ControlPoints[i].DistanceTo(ControlPoints[i - 1]); if (d <= l || i == ControlPoints.Count - 1) return ControlPoints[i - 1] + (ControlPoints[i] - ControlPoints[i - 1]) * (l == 0 ? 0 : Math.Min(1, d / l)); d -= l; }
            return ControlPoints[0];
        }
        public override IList<XYZ> Tessellate() => ControlPoints.ToList();
        public override Curve CreateTransformed(Transform t) => new HermiteSpline { ControlPoints = ControlPoints.Select(t.OfPoint).ToList() };
    }
    /// <summary>Conversion between the API's internal units (feet, square feet, radians) and display units.</summary>
    public static partial class UnitUtils
    {
        /// <summary>
        /// Any unit not listed gives a factor of 1, so its values pass through unchanged in feet;
        /// this includes DUT_METERS_CENTIMETERS, which Revit converts like meters.
        /// </summary>
        public static double Factor(DisplayUnitType u)
        {
            switch (u)
            {
                case DisplayUnitType.DUT_METERS: return 0.3048;
                case DisplayUnitType.DUT_CENTIMETERS: return 30.48;
                case DisplayUnitType.DUT_MILLIMETERS: return 304.8;
                case DisplayUnitType.DUT_DECIMETERS: return 3.048;
                case DisplayUnitType.DUT_DECIMAL_INCHES: case DisplayUnitType.DUT_FRACTIONAL_INCHES: return 12;
                case DisplayUnitType.DUT_SQUARE_METERS: return 0.3048 * 0.3048;
                case DisplayUnitType.DUT_SQUARE_CENTIMETERS: return 30.48 * 30.48;
                case DisplayUnitType.DUT_SQUARE_MILLIMETERS: return 304.8 * 304.8;
                default: return 1;
            }
        }
        public static double ConvertToInternalUnits(double value, DisplayUnitType u) => value / Factor(u);
        public static double ConvertFromInternalUnits(double value, DisplayUnitType u) => value * Factor(u);
        public static double Convert(double value, DisplayUnitType from, DisplayUnitType to) => value / Factor(from) * Factor(to);
    }

    /// <summary>2012 iteration over a collector.</summary>
    public partial class FilteredElementIterator : RevitIterator<Element> { internal FilteredElementIterator(List<Element> l) : base(l) { } }
    public partial class FilteredElementCollector { public FilteredElementIterator GetElementIterator() => new FilteredElementIterator(ToElements().ToList()); }
    public partial class ElementSetIterator : RevitIterator<Element> { internal ElementSetIterator(List<Element> l) : base(l) { } }
    public partial class ElementSet { public new ElementSetIterator ForwardIterator() => new ElementSetIterator(Items); }
    /// <summary>2012 Element.ParametersMap: the parameters by name.</summary>
    public partial class ParameterMap : IEnumerable<Parameter>
    {
        readonly List<Parameter> ps;
        internal ParameterMap(IEnumerable<Parameter> p) { ps = p.ToList(); }
        public bool Contains(string name) => ps.Any(p => p.Definition.Name == name);
        public Parameter get_Item(string name) => ps.FirstOrDefault(p => p.Definition.Name == name);
        public Parameter Item(string name) => get_Item(name);
        public int Size => ps.Count;
        public bool IsEmpty => ps.Count == 0;
        public IEnumerator<Parameter> GetEnumerator() => ps.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }
    public partial class Element
    {
        public ParameterMap ParametersMap => new ParameterMap(ParameterList);
        /// <summary>2012: the element's type.</summary>
        public ElementType ObjectType { get => Document?.GetElement(GetTypeId()) as ElementType; set => ChangeTypeId(value.Id); }
    }
    public abstract partial class DefinitionBindingMap { }
    public partial class Transform
    {
        /// <summary>
        /// Any index other than 0 or 1 sets BasisZ here; Revit accepts only 0 to 2 and throws for
        /// other indices.
        /// </summary>
        public void set_Basis(int i, XYZ v) { if (i == 0) BasisX = v; else if (i == 1) BasisY = v; else BasisZ = v; }
    }
    public partial class Document { public PhaseArray Phases { get { var a = new PhaseArray(); foreach (var p in AllElements.OfType<Phase>()) a.Append(p); return a; } } }
}
namespace Autodesk.Revit.DB.Structure
{
    public enum AnalyticalCurveType { RawCurves }
    public partial class AnalyticalModel : Element { }
}
namespace Autodesk.Revit.DB.Plumbing { public partial class FlexPipe : MEPCurve { } }
