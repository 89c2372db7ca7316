// Part of the Revit API stand-in: the element classes and their hierarchy. Members beyond the basics are
// added by each area in its own partial files (stubs/RevitAPI/<Area>/).
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public partial class Level : Element
    {
        public double Elevation { get => get_Parameter(BuiltInParameter.LEVEL_ELEV)?.AsDouble() ?? 0; set => (get_Parameter(BuiltInParameter.LEVEL_ELEV) ?? AddParameter(BuiltInParameter.LEVEL_ELEV, 0.0)).Set(value); }
    }
    public partial class View : Element
    {
        /// <summary>
        /// ViewType, IsTemplate, Origin and the three view directions can be set here, and nothing
        /// keeps the directions perpendicular; Revit exposes them as read-only.
        /// </summary>
        public ViewType ViewType { get; set; } = ViewType.FloorPlan;
        public int Scale { get; set; } = 100;
        public bool IsTemplate { get; set; }
        public XYZ Origin { get; set; } = XYZ.Zero;
        public XYZ ViewDirection { get; set; } = XYZ.BasisZ;
        public XYZ RightDirection { get; set; } = XYZ.BasisX;
        public XYZ UpDirection { get; set; } = XYZ.BasisY;
        public BoundingBoxXYZ CropBox { get; set; }
        public SketchPlane SketchPlane { get; set; }
        public bool CanBePrinted => !IsTemplate;
    }
    public partial class ViewPlan : View { }
    public partial class ViewSection : View { }
    public partial class View3D : View { }
    public partial class ViewSheet : View
    {
        public string SheetNumber { get => get_Parameter(BuiltInParameter.SHEET_NUMBER)?.AsString() ?? ""; set => (get_Parameter(BuiltInParameter.SHEET_NUMBER) ?? AddParameter(BuiltInParameter.SHEET_NUMBER, "")).Set(value); }
    }
    public partial class TableView : View { }
    public partial class ViewSchedule : TableView { }
    public partial class Viewport : Element { public ElementId ViewId { get; set; } = ElementId.InvalidElementId; }
    public partial class SketchPlane : Element { public Plane Plane { get; set; } = new Plane(); public Plane GetPlane() => Plane; }

    public partial class HostObject : Element { }
    public partial class Wall : HostObject
    {
        public WallType WallType { get => Document?.GetElement(GetTypeId()) as WallType; set => ChangeTypeId(value.Id); }
        public double Width { get => get_Parameter(BuiltInParameter.WALL_ATTR_WIDTH_PARAM)?.AsDouble() ?? WallType?.Width ?? 0; }
    }
    public partial class CeilingAndFloor : HostObject { }
    public partial class Floor : CeilingAndFloor { public FloorType FloorType => Document?.GetElement(GetTypeId()) as FloorType; }
    public partial class Ceiling : CeilingAndFloor { }
    public partial class RoofBase : HostObject { public RoofType RoofType => Document?.GetElement(GetTypeId()) as RoofType; }
    public partial class FootPrintRoof : RoofBase { }

    public partial class Instance : Element
    {
    }
    public partial class FamilyInstance : Instance
    {
        public FamilySymbol Symbol { get => Document?.GetElement(GetTypeId()) as FamilySymbol; set => ChangeTypeId(value.Id); }
        public Element Host => Document?.GetElement(HostId);
        /// <summary>
        /// HandFlipped, FacingFlipped and FacingOrientation are plain settable values that move
        /// nothing, while in Revit they are read-only and change through flipHand and flipFacing.
        /// </summary>
        public bool HandFlipped { get; set; }
        public bool FacingFlipped { get; set; }
        public XYZ FacingOrientation { get; set; } = XYZ.BasisY;
    }
    public partial class ImportInstance : Instance { }
    public partial class InsertableObject : ElementType { }
    public partial class FamilySymbol : InsertableObject
    {
        /// <summary>
        /// The family is found by matching FamilyName against family names: the first family with
        /// that name wins, and null comes back when none matches.
        /// </summary>
        public Family Family => Document?.AllElements.OfType<Family>().FirstOrDefault(f => f.Name == FamilyName);
    }
    public partial class Family : Element { }
    public partial class HostObjAttributes : ElementType { }
    public partial class WallType : HostObjAttributes { public double Width { get => get_Parameter(BuiltInParameter.WALL_ATTR_WIDTH_PARAM)?.AsDouble() ?? 0; } public WallKind Kind { get; set; } = WallKind.Basic; }
    public partial class FloorType : HostObjAttributes { }
    public partial class RoofType : HostObjAttributes { }
    public partial class GroupType : ElementType { }
    public partial class Group : Element { public GroupType GroupType => Document?.GetElement(GetTypeId()) as GroupType; public IList<ElementId> GetMemberIds() => Document.AllElements.Where(e => e.GroupId == Id).Select(e => e.Id).ToList(); }

    public partial class CurveElement : Element
    {
        public Curve GeometryCurve { get => (Location as LocationCurve)?.Curve; set { if (Location is LocationCurve l) l.Curve = value; else Location = new LocationCurve(value); } }
        public GraphicsStyle LineStyle { get; set; }
    }
    public partial class ModelCurve : CurveElement { }
    public partial class DetailCurve : CurveElement { }
    public partial class DetailLine : DetailCurve { }
    public partial class TextElement : Element { }
    public partial class TextNote : TextElement
    {
        string text = "";
        public string Text { get => text; set { var o = text; Changing(() => text = o); text = value; } }
        public XYZ Coord => (Location as LocationPoint)?.Point;
    }
    public partial class TextNoteType : ElementType { }
    public partial class Dimension : Element { }
    public partial class IndependentTag : Element { public ElementId TaggedLocalElementId { get; set; } = ElementId.InvalidElementId; }
    public partial class Material : Element { }
    public partial class GraphicsStyle : Element { }
    public partial class Phase : Element { }
    public partial class ProjectInfo : Element { }

    public partial class SpatialElement : Element
    {
        /// <summary>
        /// Read from the ROOM_AREA parameter, with 0 when that parameter is missing; Revit computes
        /// the area from the boundaries.
        /// </summary>
        public double Area => get_Parameter(BuiltInParameter.ROOM_AREA)?.AsDouble() ?? 0;
        public string Number { get => get_Parameter(BuiltInParameter.ROOM_NUMBER)?.AsString() ?? ""; set => (get_Parameter(BuiltInParameter.ROOM_NUMBER) ?? AddParameter(BuiltInParameter.ROOM_NUMBER, "")).Set(value); }
        public override string Name { get => get_Parameter(BuiltInParameter.ROOM_NAME)?.AsString() ?? base.Name; set { if (get_Parameter(BuiltInParameter.ROOM_NAME) is Parameter p) p.Set(value); else base.Name = value; } }
    }
    public partial class Area : SpatialElement { }
    public partial class MEPCurve : HostObject { }
    public partial class MEPCurveType : ElementType { }
    public partial class MEPSystem : Element { }
    public partial class MEPModel : APIObject { }
    public partial class InsulationLiningBase : Element { public ElementId HostElementId => HostId; }
    public partial class Connector : APIObject { }
    public partial class ConnectorManager : APIObject { }
    public partial class ConnectorSet : RevitSet<Connector> { }
}
namespace Autodesk.Revit.DB.Architecture
{
    public partial class Room : SpatialElement { }
}
namespace Autodesk.Revit.DB.Mechanical
{
    public partial class Space : SpatialElement { }
    public partial class Duct : MEPCurve { }
    public partial class FlexDuct : MEPCurve { }
    public partial class DuctType : MEPCurveType { }
    public partial class DuctInsulation : InsulationLiningBase { }
    public partial class DuctInsulationType : ElementType { }
    public partial class MechanicalSystem : MEPSystem { }
}
namespace Autodesk.Revit.DB.Plumbing
{
    public partial class Pipe : MEPCurve { }
    public partial class PipeInsulation : InsulationLiningBase { }
    public partial class PipeInsulationType : ElementType { }
    public partial class PipingSystem : MEPSystem { }
}
namespace Autodesk.Revit.DB
{
    public partial class CompoundStructure : APIObject { public IList<CompoundStructureLayer> GetLayers() => Layers; public List<CompoundStructureLayer> Layers { get; } = new List<CompoundStructureLayer>(); }
    public partial class CompoundStructureLayer : APIObject { public double Width { get; set; } public ElementId MaterialId { get; set; } = ElementId.InvalidElementId; }
    public partial class ScheduleDefinition : APIObject { }
    public partial class ScheduleField : APIObject { }
    public partial class TableData : APIObject { }
    public partial class TableSectionData : APIObject { }
}
namespace Autodesk.Revit.DB.IFC { public partial class ExporterIFC { } }
namespace Autodesk.Revit.UI.Events { public partial class DialogBoxShowingEventArgs : Autodesk.Revit.DB.Events.RevitAPIEventArgs { } }
