// Part of the Revit API stand-in (the CAD host is not rebuilt): copying elements, groups (placing a group copies
// its members, which is how a duct is duplicated) and detail curves. Written as the Sheets area writes them.
using System.Collections.Generic;
using System.Linq;
using RevitStub;

namespace Autodesk.Revit.DB
{
    public partial class Element
    {
        /// <summary>Stand-in: adds a copy of this element (parameters, location, stored entities; a group with its members), moved by offset.</summary>
        internal Element CopyElement(XYZ offset = null)
        {
            var c = (Element)MemberwiseClone();
            c.Id = ElementId.InvalidElementId; c.uniqueId = null; c.location = null;
            typeof(Element).GetField(nameof(ParameterList), System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(c, new List<Parameter>());
            typeof(Element).GetField(nameof(Entities), System.Reflection.BindingFlags.NonPublic | System.Reflection.BindingFlags.Instance).SetValue(c, new Dictionary<System.Guid, ExtensibleStorage.Entity>());
            foreach (var p in ParameterList) c.AddParameter(new Parameter(p.Definition, p.StorageType, p.Value, p.IsReadOnly) { DisplayText = p.DisplayText });
            foreach (var kv in Entities) c.Entities[kv.Key] = new ExtensibleStorage.Entity(kv.Value);
            offset = offset ?? XYZ.Zero;
            if (Location is LocationPoint lp) c.Location = this is Group ? new GroupLocation(lp.Point + offset) : new LocationPoint(lp.Point + offset, lp.Rotation);
            if (Location is LocationCurve lc) c.Location = new LocationCurve(lc.Curve.CreateTransformed(Transform.CreateTranslation(offset)));
            Document.AddElement(c);
            if (this is Group g) foreach (var m in g.GetMemberIds()) { var mc = Document.GetElement(m).CopyElement(offset); mc.GroupId = c.Id; }
            return c;
        }
    }

    /// <summary>Stand-in: a group's location; moving it moves the members.</summary>
    public class GroupLocation : LocationPoint
    {
        public GroupLocation(XYZ p) : base(p) { }
        public override bool Move(XYZ v)
        {
            base.Move(v);
            foreach (var m in ((Group)Owner).GetMemberIds()) Owner.Document.GetElement(m).Location?.Move(v);
            return true;
        }
    }
    public partial class GroupType { internal List<ElementId> Template = new List<ElementId>(); internal XYZ Origin = XYZ.Zero; }
    public partial class Group
    {
        /// <summary>Frees the members and deletes the group.</summary>
        public ICollection<ElementId> UngroupMembers()
        {
            var ids = GetMemberIds();
            foreach (var m in ids) { var e = Document.GetElement(m); e.Changing(() => e.GroupId = Id); e.GroupId = ElementId.InvalidElementId; }
            Document.Delete(Id);
            return ids;
        }
    }
}

namespace Autodesk.Revit.Creation
{
    using Autodesk.Revit.DB;

    public partial class Document
    {
        /// <summary>A detail line (for a Line) or curve drawn in the view.</summary>
        public DetailCurve NewDetailCurve(View view, Curve curve) =>
            Doc.AddElement(curve is Line ? new DetailLine { Category = Category.Of(BuiltInCategory.OST_Lines), OwnerViewId = view.Id, Location = new LocationCurve(curve) }
                : new DetailCurve { Category = Category.Of(BuiltInCategory.OST_Lines), OwnerViewId = view.Id, Location = new LocationCurve(curve) });
        /// <summary>A group of the elements, with a new group type; its point is the centre of their boxes. Drawn elements give a detail group.</summary>
        public Group NewGroup(ICollection<ElementId> ids)
        {
            var members = ids.Select(Doc.GetElement).ToList();
            var owner = members.Select(m => m.OwnerViewId).Distinct().ToList();
            var detail = owner.Count == 1 && owner[0] != ElementId.InvalidElementId;
            var cat = detail ? Category.Of(BuiltInCategory.OST_IOSDetailGroups) : null;
            var boxes = members.Select(m => m.get_BoundingBox(null)).Where(b => b != null).SelectMany(b => new[] { b.Min, b.Max }).ToList();
            var center = boxes.Count == 0 ? XYZ.Zero : (BoundingBoxXYZ.Around(boxes).Min + BoundingBoxXYZ.Around(boxes).Max) / 2;
            var type = Doc.AddElement(new GroupType { Name = "Group " + (Doc.AllElements.OfType<GroupType>().Count() + 1), Category = cat, Template = ids.ToList(), Origin = center });
            var group = Doc.AddElement(new Group { Name = type.Name, Category = cat, OwnerViewId = detail ? owner[0] : ElementId.InvalidElementId, Location = new GroupLocation(center) });
            group.ChangeTypeId(type.Id);
            foreach (var m in members) { var e = m; e.Changing(() => e.GroupId = ElementId.InvalidElementId); e.GroupId = group.Id; }
            return group;
        }
        /// <summary>An instance of the group type at point: copies of the type's members moved by point less its origin.</summary>
        public Group PlaceGroup(XYZ point, GroupType type)
        {
            var group = Doc.AddElement(new Group { Name = type.Name, Category = type.Category, Location = new GroupLocation(point) });
            group.ChangeTypeId(type.Id);
            foreach (var m in type.Template.Select(Doc.GetElement).Where(m => m != null).ToList())
            {
                var c = m.CopyElement(point - type.Origin);
                c.GroupId = group.Id;
                group.OwnerViewId = c.OwnerViewId;
            }
            return group;
        }
    }
}
