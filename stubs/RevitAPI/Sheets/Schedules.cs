// Part of the Revit API stand-in (the CAD host is not rebuilt): schedules. A schedule lists the elements (not types)
// of its category in id order; body row 0 holds the headings, each further row one element, one column per
// visible field. Model file: <element class="ViewSchedule" scheduleCategory="OST_Doors" ...>
//   <field id="1" heading="Mark" param="ALL_MODEL_MARK" hidden="false"/> (param: a BuiltInParameter or a parameter name)
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Autodesk.Revit.DB
{
    public partial class ViewSchedule
    {
        ScheduleDefinition definition;
        public ScheduleDefinition Definition => definition ?? (definition = new ScheduleDefinition { Schedule = this });
        public bool IsTitleblockRevisionSchedule { get; set; }
        public TableData GetTableData() => new TableData { Schedule = this };
        internal List<Element> Rows => Document.AllElements.Where(e => !(e is ElementType) && e.Category != null && e.Category.Id == Definition.CategoryId).ToList();
        internal List<ScheduleField> Columns => Definition.Fields.Where(f => !f.IsHidden).ToList();
        public string GetCellText(SectionType section, int row, int column)
        {
            if (section != SectionType.Body) return "";
            var f = Columns[column];
            if (row == 0) return f.ColumnHeading;
            var e = Rows[row - 1];
            var p = Of(e, f.ParameterId) ?? Of(Document.GetElement(e.GetTypeId()), f.ParameterId);
            return p == null ? "" : p.StorageType == StorageType.String ? p.AsString() ?? "" : p.AsValueString();
        }
        static Parameter Of(Element e, ElementId id) => e?.ParameterList.FirstOrDefault(p => p.Id == id);
        protected internal override void ReadXml(XElement x)
        {
            if (x.Attribute("scheduleCategory") != null) Definition.CategoryId = RevitStub.ModelFile.CategoryOf((string)x.Attribute("scheduleCategory")).Id;
            foreach (var f in x.Elements("field"))
            {
                var param = (string)f.Attribute("param");
                var pid = Enum.TryParse(param, out BuiltInParameter b) ? new ElementId(b) : int.TryParse(param, out int i) ? new ElementId(i) : new InternalDefinition(param).Id;
                Definition.Fields.Add(new ScheduleField { FieldId = new ScheduleFieldId((int)f.Attribute("id")), ColumnHeading = (string)f.Attribute("heading"), ParameterId = pid, IsHidden = (bool?)f.Attribute("hidden") ?? false, Definition = Definition });
            }
        }
        protected internal override void WriteXml(XElement x)
        {
            var cat = Category.GetCategory(Document, Definition.CategoryId);
            if (cat != null) x.Add(new XAttribute("scheduleCategory", cat.BuiltInCategory != BuiltInCategory.INVALID ? cat.BuiltInCategory.ToString() : cat.Name));
            foreach (var f in Definition.Fields)
                x.Add(new XElement("field", new XAttribute("id", f.FieldId.IntegerValue), new XAttribute("heading", f.ColumnHeading ?? ""), new XAttribute("param", f.ParameterId.IntegerValue), new XAttribute("hidden", f.IsHidden)));
        }
    }

    public partial class ScheduleDefinition
    {
        internal ViewSchedule Schedule;
        internal readonly List<ScheduleField> Fields = new List<ScheduleField>();
        public ElementId CategoryId { get; set; } = ElementId.InvalidElementId;
        public int GetFieldCount() => Fields.Count;
        public ScheduleField GetField(int index) => Fields[index];
        public ScheduleField GetField(ScheduleFieldId id) => Fields.FirstOrDefault(f => f.FieldId.IntegerValue == id.IntegerValue);
        public IList<ScheduleFieldId> GetFieldOrder() => Fields.Select(f => f.FieldId).ToList();
        public void RemoveField(ScheduleFieldId id) => Fields.Remove(GetField(id));
        /// <summary>The parameters of the elements of the category (and of their types), one field each.</summary>
        public IList<SchedulableField> GetSchedulableFields()
        {
            var doc = Schedule.Document;
            var ps = Schedule.Rows.SelectMany(e => e.ParameterList.Concat(doc.GetElement(e.GetTypeId())?.ParameterList ?? new List<Parameter>()));
            return ps.GroupBy(p => p.Id).Select(g => new SchedulableField { ParameterId = g.Key, Name = g.First().Definition.Name }).ToList();
        }
        public ScheduleField AddField(SchedulableField f)
        {
            var field = new ScheduleField { FieldId = new ScheduleFieldId(Fields.Select(x => x.FieldId.IntegerValue).DefaultIfEmpty(0).Max() + 1), ColumnHeading = f.Name, ParameterId = f.ParameterId, Definition = this };
            Fields.Add(field);
            return field;
        }
    }
    public partial class ScheduleField
    {
        internal ScheduleDefinition Definition;
        public ScheduleFieldId FieldId { get; internal set; }
        public int FieldIndex => Definition.Fields.IndexOf(this);
        public string ColumnHeading { get; set; }
        public ElementId ParameterId { get; internal set; } = ElementId.InvalidElementId;
        public bool IsHidden { get; set; }
        public string GetName() => ColumnHeading;
    }
    public partial class SchedulableField
    {
        public ElementId ParameterId { get; internal set; }
        internal string Name;
        public string GetName(Document doc) => Name;
    }
    public partial class TableData
    {
        internal ViewSchedule Schedule;
        public TableSectionData GetSectionData(SectionType section) => new TableSectionData { Schedule = Schedule, Section = section };
    }
    public partial class TableSectionData
    {
        internal ViewSchedule Schedule; internal SectionType Section;
        public int FirstRowNumber => 0;
        public int FirstColumnNumber => 0;
        public int NumberOfRows => Section == SectionType.Body ? Schedule.Rows.Count + 1 : 0;
        public int NumberOfColumns => Section == SectionType.Body ? Schedule.Columns.Count : 0;
        /// <summary>The schedule's category on element rows, none on the heading row.</summary>
        public ElementId GetCellCategoryId(int row, int column) => row > 0 && row < NumberOfRows ? Schedule.Definition.CategoryId : ElementId.InvalidElementId;
        public ElementId GetCellParamId(int row, int column) => column < NumberOfColumns ? Schedule.Columns[column].ParameterId : ElementId.InvalidElementId;
        public TableMergedCell GetMergedCell(int row, int column) => new TableMergedCell { Top = row, Bottom = row, Left = column, Right = column };
    }
    public partial class TableMergedCell { public int Top { get; set; } public int Bottom { get; set; } public int Left { get; set; } public int Right { get; set; } }

    public abstract partial class DefinitionBindingMap
    {
        public DefinitionBindingMapIterator ForwardIterator() => ((BindingMap)this).ForwardIterator();
        public Binding this[Definition d] => ((BindingMap)this).get_Item(d);
    }
}
