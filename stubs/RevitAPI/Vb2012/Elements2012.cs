// Part of the Revit API stand-in: 2012 API members the VB add-in (welneVia) calls on documents and elements:
// the display unit system, a door's rooms, the demolition phase, new unplaced rooms, face edge loops.
using System.Linq;
using System.Xml.Linq;
using Autodesk.Revit.DB.Architecture;

namespace Autodesk.Revit.DB
{
    public enum DisplayUnit { IMPERIAL, METRIC }

    public partial class Document
    {
        /// <summary>Metric when the project's length unit is a metric one.</summary>
        public DisplayUnit DisplayUnitSystem =>
            LengthUnit == DisplayUnitType.DUT_METERS || LengthUnit == DisplayUnitType.DUT_CENTIMETERS || LengthUnit == DisplayUnitType.DUT_MILLIMETERS
            || LengthUnit == DisplayUnitType.DUT_DECIMETERS || LengthUnit == DisplayUnitType.DUT_METERS_CENTIMETERS ? DisplayUnit.METRIC : DisplayUnit.IMPERIAL;
    }

    public partial class Element
    {
        /// <summary>The phase named by the element's "Phase Demolished" parameter, if any.</summary>
        public Phase PhaseDemolished => Document?.GetElement(LookupParameter("Phase Demolished")?.AsElementId()) as Phase;
    }

    /// <summary>A door's or window's rooms, kept in the model file as &lt;element ... fromRoom="id" toRoom="id" room="id"&gt;.</summary>
    public partial class FamilyInstance
    {
        ElementId fromRoom = ElementId.InvalidElementId, toRoom = ElementId.InvalidElementId, room = ElementId.InvalidElementId;
        public Room FromRoom { get => Document?.GetElement(fromRoom) as Room; set => fromRoom = value?.Id ?? ElementId.InvalidElementId; }
        public Room ToRoom { get => Document?.GetElement(toRoom) as Room; set => toRoom = value?.Id ?? ElementId.InvalidElementId; }
        public Room Room { get => Document?.GetElement(room) as Room; set => room = value?.Id ?? ElementId.InvalidElementId; }
        public void FlipFromToRoom()
        {
            var o = fromRoom;
            Changing(() => { toRoom = fromRoom; fromRoom = o; });
            fromRoom = toRoom; toRoom = o;
        }
        internal void ReadRooms(XElement x)
        {
            fromRoom = RevitStub.ModelFile.Id((string)x.Attribute("fromRoom"));
            toRoom = RevitStub.ModelFile.Id((string)x.Attribute("toRoom"));
            room = RevitStub.ModelFile.Id((string)x.Attribute("room"));
        }
        internal void WriteRooms(XElement x)
        {
            if (fromRoom != ElementId.InvalidElementId) x.SetAttributeValue("fromRoom", fromRoom);
            if (toRoom != ElementId.InvalidElementId) x.SetAttributeValue("toRoom", toRoom);
            if (room != ElementId.InvalidElementId) x.SetAttributeValue("room", room);
        }
    }

    public partial class Face
    {
        public EdgeArrayArray EdgeLoops { get; set; } = new EdgeArrayArray();
    }
}

namespace Autodesk.Revit.Creation
{
    public partial class Document
    {
        /// <summary>An unplaced room of the phase: name "Room", the next free number, no area.</summary>
        public Room NewRoom(Autodesk.Revit.DB.Phase phase)
        {
            var numbers = Doc.AllElements.OfType<Room>().Select(r => int.TryParse(r.Number, out var n) ? n : 0);
            var room = new Room { Name = "Room", Category = Autodesk.Revit.DB.Category.Of(Autodesk.Revit.DB.BuiltInCategory.OST_Rooms) };
            room.AddParameter(Autodesk.Revit.DB.BuiltInParameter.ROOM_NAME, "Room");
            room.AddParameter(Autodesk.Revit.DB.BuiltInParameter.ROOM_NUMBER, (numbers.DefaultIfEmpty(0).Max() + 1).ToString());
            room.AddParameter(Autodesk.Revit.DB.BuiltInParameter.ROOM_AREA, 0.0, true);
            room.AddParameter("Phase", phase.Id, true);
            return Doc.AddElement(room);
        }
    }
}
