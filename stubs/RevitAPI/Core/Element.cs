// Part of the Revit API stand-in: ElementId, Element, parameters, categories.
// Other parts add members in partial files; an element class reads/writes its own extra model-file XML
// by overriding Element.ReadXml / WriteXml (see RevitStub/ModelFile.cs).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;

namespace Autodesk.Revit.DB
{
    public partial class ElementId : IComparable<ElementId>
    {
        public ElementId(int id) { IntegerValue = id; }
        public ElementId(BuiltInParameter p) : this((int)p) { }
        public ElementId(BuiltInCategory c) : this((int)c) { }
        public int IntegerValue { get; }
        public static ElementId InvalidElementId => new ElementId(-1);
        public int Compare(ElementId other) => CompareTo(other);
        public int CompareTo(ElementId other) => IntegerValue.CompareTo(other?.IntegerValue ?? int.MinValue);
        public override bool Equals(object obj) => obj is ElementId o && o.IntegerValue == IntegerValue;
        public override int GetHashCode() => IntegerValue;
        public static bool operator ==(ElementId a, ElementId b) => ReferenceEquals(a, null) ? ReferenceEquals(b, null) : a.Equals(b);
        public static bool operator !=(ElementId a, ElementId b) => !(a == b);
        public override string ToString() => IntegerValue.ToString(CultureInfo.InvariantCulture);
    }

    public partial class Element : IDisposable
    {
        public ElementId Id { get; internal set; } = ElementId.InvalidElementId;
        public Document Document { get; internal set; }
        string name = "";
        public virtual string Name { get => name; set { var o = name; Changing(() => name = o); name = value; } }
        Category category;
        public Category Category { get => category; set { var o = category; Changing(() => category = o); category = value; } }
        string uniqueId;
        /// <summary>
        /// The id is built on first read from a new GUID and the element id at that moment, then
        /// kept even if Id changes later, and it can be set; in Revit, UniqueId is read-only.
        /// </summary>
        public string UniqueId { get => uniqueId ?? (uniqueId = Guid.NewGuid().ToString() + "-" + Id.IntegerValue.ToString("x8")); set => uniqueId = value; }
        ElementId typeId = ElementId.InvalidElementId, levelId = ElementId.InvalidElementId;
        public ElementId GetTypeId() => typeId;
        /// <summary>
        /// Any id is taken without a check and nothing is returned, whereas Revit's ChangeTypeId
        /// checks that the id is a fitting type and returns an ElementId.
        /// </summary>
        public void ChangeTypeId(ElementId id) { var o = typeId; Changing(() => typeId = o); typeId = id; }
        /// <summary>
        /// Settable here, while in Revit LevelId is read-only.
        /// </summary>
        public ElementId LevelId { get => levelId; set { var o = levelId; Changing(() => levelId = o); levelId = value; } }
        public Level Level => Document?.GetElement(levelId) as Level;
        /// <summary>Stand-in: the host element (door in wall), the owner view (annotations), the group.</summary>
        public ElementId HostId { get; set; } = ElementId.InvalidElementId;
        /// <summary>
        /// OwnerViewId and GroupId can be set here, and setting them records no undo step; Revit
        /// exposes both as read-only.
        /// </summary>
        public ElementId OwnerViewId { get; set; } = ElementId.InvalidElementId;
        public ElementId GroupId { get; set; } = ElementId.InvalidElementId;
        public bool ViewSpecific => OwnerViewId != ElementId.InvalidElementId;
        Location location;
        /// <summary>
        /// Settable here, while Revit's Location is read-only; the new location is bound to this
        /// element so that its own changes go through Changing.
        /// </summary>
        public Location Location { get => location; set { location = value; if (value != null) value.Owner = this; } }
        public bool IsValidObject => Document?.GetElement(Id) == this;
        public void Dispose() { }
        public override string ToString() => GetType().Name + " " + Id + " " + Name;

        /// <summary>Records a change of this element (undo action) with its document: see Document.Record.</summary>
        protected internal void Changing(Action undo, ElementId parameterId = null) => Document?.Record(this, undo, parameterId);

        // parameters
        internal readonly List<Parameter> ParameterList = new List<Parameter>();
        public ParameterSet Parameters { get { var s = new ParameterSet(); foreach (var p in ParameterList) s.Insert(p); return s; } }
        public Parameter get_Parameter(BuiltInParameter p) => ParameterList.FirstOrDefault(x => x.Definition is InternalDefinition d && d.BuiltInParameter == p && p != BuiltInParameter.INVALID);
        public Parameter get_Parameter(string name) => LookupParameter(name);
        public Parameter get_Parameter(Guid guid) => ParameterList.FirstOrDefault(x => x.IsShared && x.GUID == guid);
        public Parameter get_Parameter(Definition d) => d is InternalDefinition i && i.BuiltInParameter != BuiltInParameter.INVALID ? get_Parameter(i.BuiltInParameter) : d is ExternalDefinition e ? get_Parameter(e.GUID) ?? LookupParameter(d.Name) : ParameterList.FirstOrDefault(x => x.Definition == d) ?? LookupParameter(d?.Name);
        public Parameter Parameter(BuiltInParameter p) => get_Parameter(p);
        public Parameter Parameter(string name) => LookupParameter(name);
        public Parameter Parameter(Guid guid) => get_Parameter(guid);
        public Parameter Parameter(Definition d) => get_Parameter(d);
        /// <summary>By name; a built-in parameter also by the name the host shows for it (UiNames).</summary>
        public Parameter LookupParameter(string name) => ParameterList.FirstOrDefault(x => x.Definition.Name == name)
            ?? ParameterList.FirstOrDefault(x => x.Definition is InternalDefinition d && UiNames.TryGetValue(d.BuiltInParameter, out var n) && n == name);
        /// <summary>The shown names of the built-in parameters that callers look up by name.</summary>
        static readonly Dictionary<BuiltInParameter, string> UiNames = new Dictionary<BuiltInParameter, string>
        {
            [BuiltInParameter.ALL_MODEL_MARK] = "Mark", [BuiltInParameter.RBS_DUCT_SYSTEM_TYPE_PARAM] = "System Type", [BuiltInParameter.RBS_PIPING_SYSTEM_TYPE_PARAM] = "System Type",
        };
        /// <summary>Stand-in: adds (or replaces) a parameter of this element.</summary>
        public Parameter AddParameter(Parameter p)
        {
            var old = p.Definition is InternalDefinition d && d.BuiltInParameter != BuiltInParameter.INVALID ? get_Parameter(d.BuiltInParameter) : LookupParameter(p.Definition.Name);
            if (old != null) ParameterList.Remove(old);
            p.Element = this; ParameterList.Add(p);
            return p;
        }
        public Parameter AddParameter(BuiltInParameter bip, object value, bool readOnly = false) => AddParameter(new Parameter(new InternalDefinition(bip), value, readOnly));
        public Parameter AddParameter(string name, object value, bool readOnly = false) => AddParameter(new Parameter(new InternalDefinition(name), value, readOnly));

        /// <summary>Model-file hooks: a class reads and writes what it adds (attributes or child elements of its &lt;element&gt;).</summary>
        protected internal virtual void ReadXml(XElement x) { }
        protected internal virtual void WriteXml(XElement x) { }

        // geometry: the stand-in answers from the element's location and bounding box
        BoundingBoxXYZ box;
        /// <summary>
        /// The view argument is ignored, so every view gets the same box: the one given to
        /// SetBoundingBox, else one built around the location, else null; Revit can answer per
        /// view.
        /// </summary>
        public virtual BoundingBoxXYZ get_BoundingBox(View view) => box ?? Location?.Box();
        public void SetBoundingBox(BoundingBoxXYZ b) => box = b;

        public static ChangeType GetChangeTypeAny() => new ChangeType(ChangeType.Any);
        public static ChangeType GetChangeTypeElementAddition() => new ChangeType(ChangeType.Addition);
        public static ChangeType GetChangeTypeElementDeletion() => new ChangeType(ChangeType.Deletion);
    }
    public partial class ElementType : Element
    {
        public string FamilyName { get; set; } = "";
    }

    public partial class Category
    {
        public Category(ElementId id, string name) { Id = id; Name = name; }
        public ElementId Id { get; }
        public string Name { get; set; }
        public Category Parent { get; set; }
        public bool AllowsBoundParameters { get; set; } = true;
        public Color LineColor { get; set; } = new Color(0, 0, 0);
        internal readonly List<Category> Subs = new List<Category>();
        public CategoryNameMap SubCategories => new CategoryNameMap(Subs);
        public BuiltInCategory BuiltInCategory => Enum.IsDefined(typeof(BuiltInCategory), Id.IntegerValue) ? (BuiltInCategory)Id.IntegerValue : BuiltInCategory.INVALID;
        static readonly Dictionary<int, Category> builtIn = new Dictionary<int, Category>();
        /// <summary>The category of a BuiltInCategory; its name is the enum name without OST_ unless the model names it.</summary>
        public static Category Of(BuiltInCategory c)
        {
            // The name drops OST_ and keeps the enum spelling, so OST_MechanicalEquipment gives
            // MechanicalEquipment without the space in Revit's category name; one Category per
            // value is cached and shared by every document.
            if (!builtIn.TryGetValue((int)c, out var cat)) builtIn[(int)c] = cat = new Category(new ElementId(c), c.ToString().Replace("OST_", ""));
            return cat;
        }
        /// <summary>
        /// The document is ignored, and the shared cached category comes back for any enum value.
        /// </summary>
        public static Category GetCategory(Document doc, BuiltInCategory c) => Of(c);
        public static Category GetCategory(Document doc, ElementId id) => Enum.IsDefined(typeof(BuiltInCategory), id.IntegerValue) ? Of((BuiltInCategory)id.IntegerValue) : doc.AllElements.Select(e => e.Category).FirstOrDefault(c => c?.Id == id);
        public override bool Equals(object obj) => obj is Category c && c.Id == Id;
        public override int GetHashCode() => Id.GetHashCode();
        public override string ToString() => Name;
    }
    public partial class Categories : IEnumerable<Category>
    {
        readonly Document doc;
        internal Categories(Document d) { doc = d; }
        /// <summary>
        /// Every BuiltInCategory value but INVALID is listed, so Size and enumeration cover the
        /// whole enum, while Revit's Categories holds only the categories of the document.
        /// </summary>
        IEnumerable<Category> All => Enum.GetValues(typeof(BuiltInCategory)).Cast<BuiltInCategory>().Where(c => c != BuiltInCategory.INVALID).Select(Category.Of)
            .Concat(doc.AllElements.Select(e => e.Category).Where(c => c != null)).Distinct();
        public Category get_Item(BuiltInCategory c) => Category.Of(c);
        public Category get_Item(string name) => All.FirstOrDefault(c => c.Name == name);
        public Category Item(BuiltInCategory c) => get_Item(c);
        [System.Runtime.CompilerServices.IndexerName("ItemAt")] public Category this[BuiltInCategory c] => get_Item(c);
        [System.Runtime.CompilerServices.IndexerName("ItemAt")] public Category this[string name] => get_Item(name);
        public Category Item(string name) => get_Item(name);
        public int Size => All.Count();
        public Category NewSubcategory(Category parent, string name)
        {
            if (parent.Subs.Any(c => c.Name == name)) throw new Autodesk.Revit.Exceptions.ArgumentException("The subcategory already exists.");
            var c = new Category(RevitStub.ModelFile.CategoryOf(parent.Name + ":" + name).Id, name) { Parent = parent };
            parent.Subs.Add(c); return c;
        }
        public IEnumerator<Category> GetEnumerator() => All.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }

    public partial class CategoryNameMap : IEnumerable<Category>
    {
        readonly List<Category> cats;
        internal CategoryNameMap(List<Category> c) { cats = c; }
        public bool Contains(string name) => cats.Any(c => c.Name == name);
        public Category get_Item(string name) => cats.FirstOrDefault(c => c.Name == name);
        public Category Item(string name) => get_Item(name);
        public int Size => cats.Count;
        public bool IsEmpty => cats.Count == 0;
        public IEnumerator<Category> GetEnumerator() => cats.GetEnumerator();
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator() => GetEnumerator();
    }
    public abstract partial class Definition
    {
        public string Name { get; set; }
        public ParameterType ParameterType { get; set; } = ParameterType.Text;
        public BuiltInParameterGroup ParameterGroup { get; set; } = BuiltInParameterGroup.INVALID;
        public UnitType UnitType => ParameterType == ParameterType.Length ? UnitType.UT_Length : ParameterType == ParameterType.Area ? UnitType.UT_Area : UnitType.UT_Undefined;
        static readonly Dictionary<string, int> ids = new Dictionary<string, int>();
        /// <summary>Stand-in: a named (not built-in) parameter gets one id per name.</summary>
        internal virtual ElementId Id { get { lock (ids) { if (!ids.TryGetValue(Name, out var i)) ids[Name] = i = 500000 + ids.Count; return new ElementId(i); } } }
    }
    public partial class InternalDefinition : Definition
    {
        /// <summary>
        /// The name is the enum name, such as ALL_MODEL_MARK, so LookupParameter finds a built-in
        /// parameter by its shown name only through UiNames; in Revit, Definition.Name is the shown
        /// name.
        /// </summary>
        public InternalDefinition(BuiltInParameter p) { BuiltInParameter = p; Name = p.ToString(); }
        public InternalDefinition(string name) { BuiltInParameter = BuiltInParameter.INVALID; Name = name; }
        public BuiltInParameter BuiltInParameter { get; }
        internal override ElementId Id => BuiltInParameter != BuiltInParameter.INVALID ? new ElementId(BuiltInParameter) : base.Id;
    }
    public partial class ExternalDefinition : Definition
    {
        public Guid GUID { get; set; } = Guid.NewGuid();
        public string Description { get; set; } = "";
        public bool Visible { get; set; } = true;
    }

    public partial class Parameter
    {
        object value;
        public Parameter(Definition d, object value = null, bool readOnly = false)
        {
            Definition = d; IsReadOnly = readOnly;
            StorageType = value is string ? StorageType.String : value is double || value is float ? StorageType.Double : value is int || value is bool ? StorageType.Integer : value is ElementId ? StorageType.ElementId : StorageType.String;
            this.value = value is bool b ? (b ? 1 : 0) : value is float f ? (double)f : value;
            if (d.ParameterType == ParameterType.Text && StorageType != StorageType.String)   // a built-in double is a length (an area when its name says so)
                d.ParameterType = StorageType != StorageType.Double ? ParameterType.Integer : !(d is InternalDefinition i && i.BuiltInParameter != BuiltInParameter.INVALID) ? ParameterType.Number : d.Name.Contains("AREA") ? ParameterType.Area : ParameterType.Length;
        }
        public Parameter(Definition d, StorageType type, object value, bool readOnly = false) : this(d, value, readOnly) { StorageType = type; }
        public Definition Definition { get; }
        public Element Element { get; internal set; }
        public StorageType StorageType { get; set; }
        public bool IsReadOnly { get; set; }
        public bool IsShared => Definition is ExternalDefinition;
        public Guid GUID => (Definition as ExternalDefinition)?.GUID ?? throw new Autodesk.Revit.Exceptions.InvalidOperationException("The parameter is not shared.");
        public ElementId Id => Definition.Id;
        public bool HasValue => value != null;
        /// <summary>Stand-in: text AsValueString shows (the model may give it); else the value formatted.</summary>
        public string DisplayText { get; set; }
        public object Value => value;

        public string AsString() => StorageType == StorageType.String ? value as string : null;
        public double AsDouble() => StorageType == StorageType.Double && value != null ? Convert.ToDouble(value, CultureInfo.InvariantCulture) : 0;
        public int AsInteger() => StorageType == StorageType.Integer && value != null ? Convert.ToInt32(value, CultureInfo.InvariantCulture) : 0;
        public ElementId AsElementId() => StorageType == StorageType.ElementId ? value as ElementId ?? ElementId.InvalidElementId : null;
        public string AsValueString()
        {
            if (DisplayText != null) return DisplayText;
            switch (StorageType)
            {
                case StorageType.Double: return UnitUtils.ConvertFromInternalUnits(AsDouble(), DisplayUnitType).ToString("0.##", CultureInfo.CurrentCulture);
                case StorageType.Integer: return AsInteger().ToString(CultureInfo.CurrentCulture);
                case StorageType.ElementId: var e = Element?.Document?.GetElement(AsElementId()); return e?.Name ?? AsElementId().ToString();
                case StorageType.String: return AsString();
            }
            return null;
        }
        /// <summary>The display unit of a length or area parameter: the document's (Document.LengthUnit / AreaUnit).</summary>
        public DisplayUnitType DisplayUnitType => Definition.ParameterType == ParameterType.Length ? Element?.Document?.LengthUnit ?? DisplayUnitType.DUT_MILLIMETERS
            : Definition.ParameterType == ParameterType.Area ? Element?.Document?.AreaUnit ?? DisplayUnitType.DUT_SQUARE_METERS : DisplayUnitType.DUT_UNDEFINED;
        public bool Set(string s) => StorageType == StorageType.String && Store(s);
        public bool Set(double d) => StorageType == StorageType.Double && Store(d);
        public bool Set(int i) => StorageType == StorageType.Integer && Store(i);
        public bool Set(ElementId id) => StorageType == StorageType.ElementId && Store(id);
        bool Store(object v)
        {
            if (IsReadOnly) throw new Autodesk.Revit.Exceptions.InvalidOperationException("The parameter is read-only.");
            var old = value; var oldText = DisplayText;
            Element?.Changing(() => { value = old; DisplayText = oldText; }, Id);
            value = v; DisplayText = null;
            return true;
        }
        /// <summary>Stand-in: the host sets a value it computes (an area, a length): Set with the read-only flag lifted; the parameter is read-only after.</summary>
        internal void SetComputed(double d) { IsReadOnly = false; Set(d); IsReadOnly = true; }
        public override string ToString() => Definition.Name + "=" + AsValueString();
    }
}
