// Part of the Revit API stand-in (the CAD host is not rebuilt): copying elements, view duplication, sheets,
// viewports and schedules placed on sheets. Model file: a Viewport carries viewId="..", a ScheduleSheetInstance
// schedule="..".
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;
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

    public partial class View
    {
        /// <summary>Stand-in: the view's extent on paper (crop box divided by the scale; 1 ft square without one).</summary>
        public BoundingBoxUV Outline => CropBox == null ? new BoundingBoxUV(-0.5, -0.5, 0.5, 0.5)
            : new BoundingBoxUV(CropBox.Min.X / Scale, CropBox.Min.Y / Scale, CropBox.Max.X / Scale, CropBox.Max.Y / Scale);

        /// <summary>A copy named "name Copy n"; WithDetailing copies the elements drawn in the view as well.</summary>
        public ElementId Duplicate(ViewDuplicateOption option)
        {
            var names = new HashSet<string>(Document.AllElements.OfType<View>().Select(v => v.Name));
            int n = 1;
            while (names.Contains(Name + " Copy " + n)) n++;
            var copy = CopyElement();
            copy.Name = Name + " Copy " + n;
            if (option == ViewDuplicateOption.WithDetailing)
                foreach (var e in Document.AllElements.Where(e => e.OwnerViewId == Id && e.GroupId == ElementId.InvalidElementId && !(e is Viewport) && !(e is ScheduleSheetInstance)).ToList())
                {
                    var ec = e.CopyElement();
                    ec.OwnerViewId = copy.Id;
                    if (ec is Group g) foreach (var m in g.GetMemberIds()) Document.GetElement(m).OwnerViewId = copy.Id;
                }
            return copy.Id;
        }
    }

    public partial class ViewSheet
    {
        /// <summary>A new sheet with the next free number, the parameters the other sheets carry (empty) and an instance of the title block.</summary>
        public static ViewSheet Create(Document doc, ElementId titleBlockTypeId)
        {
            var others = doc.AllElements.OfType<ViewSheet>().ToList();
            var sheet = new ViewSheet { Name = "Unnamed", Category = Category.Of(BuiltInCategory.OST_Sheets), ViewType = ViewType.DrawingSheet, Scale = 1 };
            foreach (var p in others.SelectMany(s => s.ParameterList).GroupBy(p => p.Definition.Name).Select(g => g.First()))
                sheet.AddParameter(new Parameter(p.Definition, p.StorageType, p.StorageType == StorageType.String ? "" : p.StorageType == StorageType.ElementId ? ElementId.InvalidElementId : p.StorageType == StorageType.Double ? 0.0 : (object)0, p.IsReadOnly));
            int n = 1;
            while (others.Any(s => s.SheetNumber == n.ToString())) n++;
            doc.AddElement(sheet);
            sheet.SheetNumber = n.ToString();
            if (doc.GetElement(titleBlockTypeId) is FamilySymbol tb)
                doc.Create.NewFamilyInstance(XYZ.Zero, tb, sheet);
            return sheet;
        }
        public ISet<ElementId> GetAllViewports() => new HashSet<ElementId>(Document.AllElements.OfType<Viewport>().Where(v => v.OwnerViewId == Id).Select(v => v.Id));
    }

    public partial class Viewport
    {
        /// <summary>Places the view on the sheet centred at point; a view other than a legend can be on one sheet only.</summary>
        public static Viewport Create(Document doc, ElementId sheetId, ElementId viewId, XYZ point)
        {
            var view = doc.GetElement(viewId) as View;
            if (view == null || view.ViewType != ViewType.Legend && doc.AllElements.OfType<Viewport>().Any(v => v.ViewId == viewId))
                throw new Autodesk.Revit.Exceptions.ArgumentException("The view cannot be added to the sheet.");
            return doc.AddElement(new Viewport { Name = view.Name, ViewId = viewId, OwnerViewId = sheetId, Category = Category.Of(BuiltInCategory.OST_Viewports), Location = new LocationPoint(point) });
        }
        public XYZ GetBoxCenter() => (Location as LocationPoint)?.Point ?? XYZ.Zero;
        public void SetBoxCenter(XYZ point) { if (Location is LocationPoint l) l.Point = point; else Location = new LocationPoint(point); }
        /// <summary>The view's outline around the box centre.</summary>
        public override BoundingBoxXYZ get_BoundingBox(View view)
        {
            var o = (Document.GetElement(ViewId) as View)?.Outline ?? new BoundingBoxUV(-0.5, -0.5, 0.5, 0.5);
            var c = GetBoxCenter(); double w = (o.Max.U - o.Min.U) / 2, h = (o.Max.V - o.Min.V) / 2;
            return new BoundingBoxXYZ { Min = new XYZ(c.X - w, c.Y - h, 0), Max = new XYZ(c.X + w, c.Y + h, 0) };
        }
        protected internal override void ReadXml(XElement x) { if (x.Attribute("viewId") != null) ViewId = ModelFile.Id((string)x.Attribute("viewId")); }
        protected internal override void WriteXml(XElement x) => x.Add(new XAttribute("viewId", ViewId));
    }

    public partial class ScheduleSheetInstance
    {
        public ElementId ScheduleId { get; set; } = ElementId.InvalidElementId;
        public XYZ Point => (Location as LocationPoint)?.Point ?? XYZ.Zero;
        public static ScheduleSheetInstance Create(Document doc, ElementId sheetId, ElementId scheduleId, XYZ origin) =>
            doc.AddElement(new ScheduleSheetInstance { Name = doc.GetElement(scheduleId)?.Name ?? "", ScheduleId = scheduleId, OwnerViewId = sheetId, Location = new LocationPoint(origin) });
        protected internal override void ReadXml(XElement x) { if (x.Attribute("schedule") != null) ScheduleId = ModelFile.Id((string)x.Attribute("schedule")); }
        protected internal override void WriteXml(XElement x) => x.Add(new XAttribute("schedule", ScheduleId));
    }
}
