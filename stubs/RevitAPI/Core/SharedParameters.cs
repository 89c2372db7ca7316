// Part of the Revit API stand-in: the shared parameter file (plain text, tab separated) and parameter bindings.
// A binding adds the parameter to every element of its categories, now and when added later.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;

namespace Autodesk.Revit.DB
{
    public partial class DefinitionFile
    {
        public string Filename { get; private set; }
        public DefinitionGroups Groups { get; private set; }
        /// <summary>Reads the file; null when no file is set or it is missing, as the host answers.</summary>
        public static DefinitionFile Open(string path)
        {
            if (string.IsNullOrEmpty(path) || !File.Exists(path)) return null;
            var f = new DefinitionFile { Filename = path }; f.Groups = new DefinitionGroups(f);
            var ids = new Dictionary<string, DefinitionGroup>();
            foreach (var l in File.ReadAllLines(path).Select(x => x.Split('\t')))
            {
                if (l[0] == "GROUP") ids[l[1]] = f.Groups.Add(l[2]);
                if (l[0] == "PARAM")
                    ids[l[5]].Definitions.Items.Add(new ExternalDefinition { GUID = Guid.Parse(l[1]), Name = l[2], ParameterType = TypeOf(l[3]), Visible = l.Length < 7 || l[6] != "0", Description = l.Length > 7 ? l[7] : "" });
            }
            return f;
        }
        static readonly string[] names = { "TEXT", "INTEGER", "NUMBER", "LENGTH", "AREA", "VOLUME", "ANGLE", "URL", "MATERIAL", "YESNO" };
        static ParameterType TypeOf(string s) { var i = Array.IndexOf(names, s); return i < 0 ? ParameterType.Text : (ParameterType)(i + 1); }
        static string NameOf(ParameterType t) => t >= ParameterType.Text ? names[(int)t - 1] : "TEXT";
        internal void Write()
        {
            var sb = new StringBuilder("# This is a Revit shared parameter file.\r\n# Do not edit manually.\r\n*META\tVERSION\tMINVERSION\r\nMETA\t2\t1\r\n*GROUP\tID\tNAME\r\n");
            var gs = Groups.ToList();
            for (int i = 0; i < gs.Count; i++) sb.Append($"GROUP\t{i + 1}\t{gs[i].Name}\r\n");
            sb.Append("*PARAM\tGUID\tNAME\tDATATYPE\tDATACATEGORY\tGROUP\tVISIBLE\tDESCRIPTION\r\n");
            for (int i = 0; i < gs.Count; i++)
                foreach (ExternalDefinition d in gs[i].Definitions) sb.Append($"PARAM\t{d.GUID}\t{d.Name}\t{NameOf(d.ParameterType)}\t\t{i + 1}\t{(d.Visible ? 1 : 0)}\t{d.Description}\r\n");
            File.WriteAllText(Filename, sb.ToString(), Encoding.Unicode);
        }
    }
    public partial class DefinitionGroups : IEnumerable<DefinitionGroup>
    {
        readonly DefinitionFile file; readonly List<DefinitionGroup> groups = new List<DefinitionGroup>();
        internal DefinitionGroups(DefinitionFile f) { file = f; }
        internal DefinitionGroup Add(string name) { var g = new DefinitionGroup(file, name); groups.Add(g); return g; }
        public DefinitionGroup Create(string name) { if (get_Item(name) != null) throw new Autodesk.Revit.Exceptions.ArgumentException("The group already exists."); var g = Add(name); file.Write(); return g; }
        public DefinitionGroup get_Item(string name) => groups.FirstOrDefault(g => g.Name == name);
        public DefinitionGroup Item(string name) => get_Item(name);
        public int Size => groups.Count;
        public bool IsEmpty => groups.Count == 0;
        public IEnumerator<DefinitionGroup> GetEnumerator() => groups.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
    public partial class DefinitionGroup
    {
        internal DefinitionGroup(DefinitionFile f, string name) { Name = name; Definitions = new Definitions(f, this); }
        public string Name { get; }
        public Definitions Definitions { get; }
    }
    public partial class Definitions : IEnumerable<Definition>
    {
        readonly DefinitionFile file; readonly DefinitionGroup group; internal readonly List<Definition> Items = new List<Definition>();
        internal Definitions(DefinitionFile f, DefinitionGroup g) { file = f; group = g; }
        public Definition Create(ExternalDefinitonCreationOptions o)
        {
            if (get_Item(o.Name) != null) throw new Autodesk.Revit.Exceptions.ArgumentException("A definition with this name already exists.");
            var d = new ExternalDefinition { Name = o.Name, ParameterType = o.Type, GUID = o.GUID ?? Guid.NewGuid(), Visible = o.Visible, Description = o.Description ?? "" };
            Items.Add(d); file?.Write(); return d;
        }
        public Definition Create(string name, ParameterType t) => Create(new ExternalDefinitonCreationOptions(name, t));
        public Definition Create(string name, ParameterType t, bool visible) => Create(new ExternalDefinitonCreationOptions(name, t) { Visible = visible });
        public Definition get_Item(string name) => Items.FirstOrDefault(d => d.Name == name);
        public Definition Item(string name) => get_Item(name);
        public bool Contains(Definition d) => Items.Contains(d);
        public int Size => Items.Count;
        public IEnumerator<Definition> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => GetEnumerator();
    }
    public partial class ExternalDefinitonCreationOptions
    {
        public ExternalDefinitonCreationOptions(string name, ParameterType t) { Name = name; Type = t; }
        public string Name { get; set; }
        public ParameterType Type { get; set; }
        public Guid? GUID { get; set; }
        public bool Visible { get; set; } = true;
        public bool UserModifiable { get; set; } = true;
        public string Description { get; set; }
    }

    public abstract partial class Binding { }
    public abstract partial class ElementBinding : Binding
    {
        protected ElementBinding(CategorySet c) { Categories = c ?? new CategorySet(); }
        public CategorySet Categories { get; set; }
    }
    public partial class InstanceBinding : ElementBinding { public InstanceBinding() : base(null) { } public InstanceBinding(CategorySet c) : base(c) { } }
    public partial class TypeBinding : ElementBinding { public TypeBinding() : base(null) { } public TypeBinding(CategorySet c) : base(c) { } }
    public partial class BindingMap : DefinitionBindingMap, IEnumerable
    {
        readonly Document doc; internal readonly List<KeyValuePair<Definition, Binding>> Map = new List<KeyValuePair<Definition, Binding>>();
        internal BindingMap(Document d) { doc = d; }
        int IndexOf(Definition d) => Map.FindIndex(kv => kv.Key.Name == d.Name);
        public bool Contains(Definition d) => IndexOf(d) >= 0;
        public Binding get_Item(Definition d) => IndexOf(d) is var i && i >= 0 ? Map[i].Value : null;
        public Binding Item(Definition d) => get_Item(d);
        public bool Insert(Definition d, Binding b) => Insert(d, b, BuiltInParameterGroup.PG_DATA);
        public bool Insert(Definition d, Binding b, BuiltInParameterGroup g)
        {
            if (Contains(d)) return false;
            d.ParameterGroup = g; var kv = new KeyValuePair<Definition, Binding>(d, b); Map.Add(kv);
            doc.Scopes.LastOrDefault()?.Undo.Add(() => Map.Remove(kv));   // a rolled-back transaction drops the binding too
            foreach (var e in doc.AllElements.ToList()) Apply(e);
            return true;
        }
        public bool Remove(Definition d) { var i = IndexOf(d); if (i < 0) return false; Map.RemoveAt(i); return true; }
        public int Size => Map.Count;
        public bool IsEmpty => Map.Count == 0;
        /// <summary>Adds the bound parameters an element lacks (an empty value of the definition's type).</summary>
        internal void Apply(Element e)
        {
            foreach (var kv in Map)
            {
                var b = kv.Value as ElementBinding;
                if (e.Category == null || b == null || !b.Categories.Contains(e.Category) || (b is TypeBinding) != (e is ElementType) || e.LookupParameter(kv.Key.Name) != null) continue;
                var t = kv.Key.ParameterType;
                object v = t == ParameterType.Text || t == ParameterType.URL ? "" : t == ParameterType.Integer || t == ParameterType.YesNo ? 0 : t == ParameterType.Material ? ElementId.InvalidElementId : (object)0.0;
                var p = new Parameter(kv.Key, v) { }; p.StorageType = v is string ? StorageType.String : v is int ? StorageType.Integer : v is ElementId ? StorageType.ElementId : StorageType.Double;
                e.AddParameter(p);
                e.Changing(() => e.ParameterList.Remove(p));
            }
        }
        public DefinitionBindingMapIterator ForwardIterator() => new DefinitionBindingMapIterator(Map);
        public IEnumerator GetEnumerator() => Map.Select(kv => kv.Value).GetEnumerator();
    }
    public partial class DefinitionBindingMapIterator
    {
        readonly List<KeyValuePair<Definition, Binding>> items; int i = -1;
        internal DefinitionBindingMapIterator(List<KeyValuePair<Definition, Binding>> l) { items = l.ToList(); }
        public bool MoveNext() => ++i < items.Count;
        public void Reset() => i = -1;
        public Definition Key => items[i].Key;
        public object Current => items[i].Value;
    }
    public partial class Document
    {
        BindingMap bindings;
        public BindingMap ParameterBindings => bindings ?? (bindings = new BindingMap(this));
    }
}
