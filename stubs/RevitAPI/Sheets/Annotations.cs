// Part of the Revit API stand-in (the CAD host is not rebuilt): text notes, detail curves, groups, type
// duplication, compound structure layers. Model file: a HostObjAttributes holds <layer width=".." material=".."/>
// children, a FamilyInstance handFlipped/facingFlipped="true" and facing="x y z".
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
using RevitStub;

namespace Autodesk.Revit.DB
{
    public partial class TextNote
    {
        public TextNoteType TextNoteType { get => Document?.GetElement(GetTypeId()) as TextNoteType; set => ChangeTypeId(value.Id); }
        double width;
        /// <summary>In model units (paper width times the view scale).</summary>
        public double Width { get => width; set { var o = width; Changing(() => width = o); width = value; } }
        /// <summary>Stand-in: the text wraps at the width, characters 0.7 and lines 1.7 text sizes tall (paper feet).</summary>
        public double Height
        {
            get
            {
                double size = TextNoteType?.get_Parameter(BuiltInParameter.TEXT_SIZE)?.AsDouble() ?? 2.5 / 304.8;
                double paper = Width / ((Document.GetElement(OwnerViewId) as View)?.Scale ?? 1);
                int perLine = System.Math.Max(1, (int)(paper / (0.7 * size)));
                return System.Math.Max(1, (Text.Length + perLine - 1) / perLine) * 1.7 * size;
            }
        }
    }

    public partial class ElementType
    {
        /// <summary>A copy of the type under a new name.</summary>
        public ElementType Duplicate(string name)
        {
            if (Document.AllElements.OfType<ElementType>().Any(t => t.GetType() == GetType() && t.Name == name))
                throw new Autodesk.Revit.Exceptions.ArgumentException("The name is already in use.");
            var t2 = (ElementType)CopyElement();
            t2.Name = name;
            return t2;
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
    public partial class GroupType
    {
        internal List<ElementId> Template = new List<ElementId>(); internal XYZ Origin = XYZ.Zero;
        /// <summary>Unique among the document's group types.</summary>
        public override string Name { get => base.Name; set { if (Document != null && Document.AllElements.OfType<GroupType>().Any(t => t != this && t.Name == value)) throw new Autodesk.Revit.Exceptions.ArgumentException("The name is already in use."); base.Name = value; } }
    }
    public partial class Group
    {
        /// <summary>The members' boxes together (the group's point when it has none).</summary>
        public override BoundingBoxXYZ get_BoundingBox(View view) => BoundingBoxXYZ.AroundBoxes(GetMemberIds().Select(m => Document.GetElement(m).get_BoundingBox(view))) ?? base.get_BoundingBox(view);
        /// <summary>Frees the members and deletes the group.</summary>
        public ICollection<ElementId> UngroupMembers()
        {
            var ids = GetMemberIds();
            foreach (var m in ids) { var e = Document.GetElement(m); e.Changing(() => e.GroupId = Id); e.GroupId = ElementId.InvalidElementId; }
            Document.Delete(Id);
            return ids;
        }
    }

    public partial class HostObjAttributes
    {
        internal readonly List<CompoundStructureLayer> Layers = new List<CompoundStructureLayer>();
        public CompoundStructure GetCompoundStructure()
        {
            if (Layers.Count == 0) return null;
            var s = new CompoundStructure();
            s.Layers.AddRange(Layers);
            return s;
        }
        protected internal override void ReadXml(XElement x)
        {
            foreach (var l in x.Elements("layer"))
                Layers.Add(new CompoundStructureLayer { Width = (double)l.Attribute("width"), MaterialId = ModelFile.Id((string)l.Attribute("material")) });
        }
        protected internal override void WriteXml(XElement x)
        {
            foreach (var l in Layers) x.Add(new XElement("layer", new XAttribute("width", ModelFile.Num(l.Width)), new XAttribute("material", l.MaterialId)));
        }
    }

    public partial class FamilyInstance
    {
        protected internal override void ReadXml(XElement x)
        {
            HandFlipped = (bool?)x.Attribute("handFlipped") ?? false;
            FacingFlipped = (bool?)x.Attribute("facingFlipped") ?? false;
            if (x.Attribute("facing") != null) FacingOrientation = ModelFile.Pt((string)x.Attribute("facing"));
            ReadRooms(x);
        }
        protected internal override void WriteXml(XElement x)
        {
            if (HandFlipped) x.Add(new XAttribute("handFlipped", true));
            if (FacingFlipped) x.Add(new XAttribute("facingFlipped", true));
            x.Add(new XAttribute("facing", ModelFile.Pt(FacingOrientation)));
            WriteRooms(x);
        }
    }
}

namespace Autodesk.Revit.Creation
{
    using Autodesk.Revit.DB;

    public partial class Document
    {
        /// <summary>A text note in the view at origin, of the document's first text type; its base direction lies in the view plane.</summary>
        public TextNote NewTextNote(View view, XYZ origin, XYZ baseVec, XYZ upVec, double lineWidth, TextAlignFlags align, string text)
        {
            if (System.Math.Abs(baseVec.DotProduct(view.ViewDirection)) > 1e-9) throw new Autodesk.Revit.Exceptions.ArgumentException("The base direction is not in the view plane.");
            var note = Doc.AddElement(new TextNote { Name = text, Category = Category.Of(BuiltInCategory.OST_TextNotes), OwnerViewId = view.Id, Location = new LocationPoint(origin) });
            note.Text = text; note.Width = lineWidth;
            var type = Doc.AllElements.OfType<TextNoteType>().FirstOrDefault();
            if (type != null) note.ChangeTypeId(type.Id);
            return note;
        }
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
            var box = BoundingBoxXYZ.AroundBoxes(members.Select(m => m.get_BoundingBox(null)));
            var center = box == null ? XYZ.Zero : (box.Min + box.Max) / 2;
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
