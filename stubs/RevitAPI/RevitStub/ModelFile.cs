// Part of the Revit API stand-in: the model file, a plain XML file a person can write and read.
//   <model title="..." lengthUnit="DUT_MILLIMETERS" areaUnit="DUT_SQUARE_METERS">   (display units; both optional)
//     <schema guid=".." name=".."><field name=".." type="System.Int32" container="Simple"/></schema>
//     <element id="12" class="Wall" category="OST_Walls" name="W1" type="11" level="10" host=".." view=".." uniqueId="..">
//       <p bip="WALL_ATTR_WIDTH_PARAM" storage="Double" value="0.82" readonly="true"/>   (or name=".." [shared="guid"];
//          optional paramType="Length/Area/Number/..." (a built-in double is a Length, an Area if its name has AREA) and display="text")
//       <point at="x y z" rotation="0"/> | <line from="x y z" to="x y z"/> | <arc from=".." to=".." mid=".."/>
//       <entity schema="guid"><f name="..">value</f></entity>
//       ... whatever the class's ReadXml/WriteXml override adds
//     </element>
//   </model>
// class is the stand-in's class name (any namespace), created by reflection, so partial classes added later plug in
// (each element class keeps a parameterless constructor). Lengths are in feet, angles in radians, as the API's.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Xml.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.ExtensibleStorage;
using Autodesk.Revit.ApplicationServices;

namespace RevitStub
{
    public static class ModelFile
    {
        static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
        public static string Num(double d) => d.ToString("R", Inv);
        public static string Pt(XYZ p) => $"{Num(p.X)} {Num(p.Y)} {Num(p.Z)}";
        public static XYZ Pt(string s) { var a = s.Split(new[] { ' ', ',' }, StringSplitOptions.RemoveEmptyEntries).Select(x => double.Parse(x, Inv)).ToArray(); return new XYZ(a[0], a[1], a.Length > 2 ? a[2] : 0); }
        public static ElementId Id(string s) => s == null ? ElementId.InvalidElementId : new ElementId(int.Parse(s, Inv));
        static readonly Dictionary<string, Type> classes = new Dictionary<string, Type>();
        public static Type ClassOf(string name)
        {
            lock (classes)
            {
                if (classes.Count == 0) foreach (var t in typeof(Element).Assembly.GetTypes().Where(t => typeof(Element).IsAssignableFrom(t) && !t.IsAbstract)) classes[t.Name] = t;
                return classes.TryGetValue(name, out var c) ? c : throw new ArgumentException("Unknown element class in the model file: " + name);
            }
        }
        static readonly Dictionary<string, Category> named = new Dictionary<string, Category>();
        public static Category CategoryOf(string s)
        {
            if (Enum.TryParse(s, out BuiltInCategory b) && b != BuiltInCategory.INVALID) return Category.Of(b);
            lock (named) { if (!named.TryGetValue(s, out var c)) named[s] = c = new Category(new ElementId(-3000000 - named.Count), s); return c; }
        }

        public static Document Load(string path, Application app = null)
        {
            var doc = Read(XDocument.Load(path).Root, app);
            doc.PathName = path;
            return doc;
        }
        public static Document Read(XElement root, Application app = null)
        {
            var doc = new Document(app);
            if (root.Attribute("title") != null) doc.Title = (string)root.Attribute("title");
            if (root.Attribute("lengthUnit") != null) doc.LengthUnit = (DisplayUnitType)Enum.Parse(typeof(DisplayUnitType), (string)root.Attribute("lengthUnit"));
            if (root.Attribute("areaUnit") != null) doc.AreaUnit = (DisplayUnitType)Enum.Parse(typeof(DisplayUnitType), (string)root.Attribute("areaUnit"));
            foreach (var s in root.Elements("schema"))
            {
                var g = Guid.Parse((string)s.Attribute("guid"));
                if (Schema.Lookup(g) != null) continue;
                var b = new SchemaBuilder(g).SetSchemaName((string)s.Attribute("name"));
                foreach (var f in s.Elements("field"))
                {
                    var t = Type.GetType((string)f.Attribute("type")) ?? typeof(Element).Assembly.GetType((string)f.Attribute("type"));
                    if ((string)f.Attribute("container") == "Array") b.AddArrayField((string)f.Attribute("name"), t); else b.AddSimpleField((string)f.Attribute("name"), t);
                }
                b.Finish();
            }
            doc.Build(() =>
            {
                foreach (var x in root.Elements("element"))
                {
                    var e = (Element)Activator.CreateInstance(ClassOf((string)x.Attribute("class")), true);
                    e.Id = Id((string)x.Attribute("id"));
                    doc.AddElement(e);
                    ReadElement(e, x);
                }
                var view = root.Attribute("activeView");
                doc.ActiveView = view != null ? doc.GetElement(Id((string)view)) as View : doc.AllElements.OfType<View>().FirstOrDefault(v => !v.IsTemplate);
            });
            doc.IsModified = false;
            return doc;
        }
        static void ReadElement(Element e, XElement x)
        {
            string A(string n) => (string)x.Attribute(n);
            if (A("name") != null) e.Name = A("name");
            if (A("category") != null) e.Category = CategoryOf(A("category"));
            if (A("type") != null) e.ChangeTypeId(Id(A("type")));
            if (A("level") != null) e.LevelId = Id(A("level"));
            if (A("host") != null) e.HostId = Id(A("host"));
            if (A("view") != null) e.OwnerViewId = Id(A("view"));
            if (A("group") != null) e.GroupId = Id(A("group"));
            if (A("uniqueId") != null) e.UniqueId = A("uniqueId");
            if (e is View v && A("viewType") != null) v.ViewType = (ViewType)Enum.Parse(typeof(ViewType), A("viewType"));
            if (e is ElementType et && A("family") != null) et.FamilyName = A("family");
            foreach (var p in x.Elements("p")) e.AddParameter(ReadParameter(p));
            foreach (var p in x.Elements("point")) e.Location = new LocationPoint(Pt((string)p.Attribute("at")), (double?)p.Attribute("rotation") ?? 0);
            foreach (var l in x.Elements("line")) e.Location = new LocationCurve(Line.CreateBound(Pt((string)l.Attribute("from")), Pt((string)l.Attribute("to"))));
            foreach (var l in x.Elements("arc")) e.Location = new LocationCurve(Arc.Create(Pt((string)l.Attribute("from")), Pt((string)l.Attribute("to")), Pt((string)l.Attribute("mid"))));
            foreach (var en in x.Elements("entity"))
            {
                var s = Schema.Lookup(Guid.Parse((string)en.Attribute("schema")));
                var ent = new Entity(s);
                foreach (var f in en.Elements("f")) { var fd = s.GetField((string)f.Attribute("name")); ent.Values[fd.FieldName] = FromText(f.Value, fd); }
                e.Entities[s.GUID] = ent;
            }
            e.ReadXml(x);
        }
        static Parameter ReadParameter(XElement p)
        {
            string A(string n) => (string)p.Attribute(n);
            Definition d = A("bip") != null ? new InternalDefinition((BuiltInParameter)Enum.Parse(typeof(BuiltInParameter), A("bip")))
                : A("shared") != null ? new ExternalDefinition { Name = A("name"), GUID = Guid.Parse(A("shared")) } : (Definition)new InternalDefinition(A("name"));
            var st = (StorageType)Enum.Parse(typeof(StorageType), A("storage") ?? "String");
            string v = A("value");
            object val = v == null ? null : st == StorageType.Double ? double.Parse(v, Inv) : st == StorageType.Integer ? int.Parse(v, Inv) : st == StorageType.ElementId ? Id(v) : (object)v;
            var par = new Parameter(d, st, val, A("readonly") == "true") { DisplayText = A("display") };
            if (A("paramType") != null) d.ParameterType = (ParameterType)Enum.Parse(typeof(ParameterType), A("paramType"));
            return par;
        }

        public static void Save(Document doc, string path) => Write(doc).Save(path);
        public static XDocument Write(Document doc)
        {
            var root = new XElement("model", new XAttribute("title", doc.Title), new XAttribute("lengthUnit", doc.LengthUnit), new XAttribute("areaUnit", doc.AreaUnit));
            if (doc.ActiveView != null) root.Add(new XAttribute("activeView", doc.ActiveView.Id));
            var used = doc.AllElements.SelectMany(e => e.Entities.Keys).Distinct().Select(Schema.Lookup).Where(s => s != null);
            foreach (var s in used)
                root.Add(new XElement("schema", new XAttribute("guid", s.GUID), new XAttribute("name", s.SchemaName ?? ""),
                    s.Fields.Select(f => new XElement("field", new XAttribute("name", f.FieldName), new XAttribute("type", f.ValueType.FullName), new XAttribute("container", f.ContainerType)))));
            foreach (var e in doc.AllElements) root.Add(WriteElement(e));
            return new XDocument(root);
        }
        static XElement WriteElement(Element e)
        {
            var x = new XElement("element", new XAttribute("id", e.Id), new XAttribute("class", e.GetType().Name));
            void A(string n, object v) { if (v != null) x.Add(new XAttribute(n, v)); }
            A("category", e.Category == null ? null : e.Category.BuiltInCategory != BuiltInCategory.INVALID ? e.Category.BuiltInCategory.ToString() : e.Category.Name);
            A("name", e.Name);
            ElementId Opt(ElementId i) => i == ElementId.InvalidElementId ? null : i;
            A("type", Opt(e.GetTypeId())); A("level", Opt(e.LevelId)); A("host", Opt(e.HostId)); A("view", Opt(e.OwnerViewId)); A("group", Opt(e.GroupId));
            A("uniqueId", e.UniqueId);
            if (e is View v) A("viewType", v.ViewType);
            if (e is ElementType et && et.FamilyName != "") A("family", et.FamilyName);
            foreach (var p in e.ParameterList)
            {
                var px = new XElement("p");
                if (p.Definition is InternalDefinition d && d.BuiltInParameter != BuiltInParameter.INVALID) px.Add(new XAttribute("bip", d.BuiltInParameter)); else px.Add(new XAttribute("name", p.Definition.Name));
                if (p.Definition is ExternalDefinition ed) px.Add(new XAttribute("shared", ed.GUID));
                px.Add(new XAttribute("storage", p.StorageType));
                if (p.Definition.ParameterType != ParameterType.Text) px.Add(new XAttribute("paramType", p.Definition.ParameterType));
                if (p.Value != null) px.Add(new XAttribute("value", p.Value is double dv ? Num(dv) : p.Value.ToString()));
                if (p.IsReadOnly) px.Add(new XAttribute("readonly", "true"));
                if (p.DisplayText != null) px.Add(new XAttribute("display", p.DisplayText));
                x.Add(px);
            }
            if (e.Location is LocationPoint lp) x.Add(new XElement("point", new XAttribute("at", Pt(lp.Point)), new XAttribute("rotation", Num(lp.Rotation))));
            if (e.Location is LocationCurve lc && lc.Curve is Line ln) x.Add(new XElement("line", new XAttribute("from", Pt(ln.GetEndPoint(0))), new XAttribute("to", Pt(ln.GetEndPoint(1)))));
            if (e.Location is LocationCurve la && la.Curve is Arc ar) x.Add(new XElement("arc", new XAttribute("from", Pt(ar.GetEndPoint(0))), new XAttribute("to", Pt(ar.GetEndPoint(1))), new XAttribute("mid", Pt(ar.Evaluate(0.5, true)))));
            foreach (var en in e.Entities.Values)
                x.Add(new XElement("entity", new XAttribute("schema", en.SchemaGUID), en.Values.Select(kv => new XElement("f", new XAttribute("name", kv.Key), ToText(kv.Value)))));
            e.WriteXml(x);
            return x;
        }
        static string ToText(object v) => v is XYZ p ? Pt(p) : v is double d ? Num(d) : v is IEnumerable l && !(v is string) ? string.Join(";", l.Cast<object>().Select(ToText)) : Convert.ToString(v, Inv);
        static object FromText(string s, Field f)
        {
            object One(string t, Type ty) => ty == typeof(XYZ) ? Pt(t) : ty == typeof(ElementId) ? Id(t) : ty == typeof(Guid) ? Guid.Parse(t) : ty == typeof(UV) ? new UV(Pt(t).X, Pt(t).Y) : Convert.ChangeType(t, ty, Inv);
            if (f.ContainerType != ContainerType.Array) return One(s, f.ValueType);
            var list = (IList)Activator.CreateInstance(typeof(List<>).MakeGenericType(f.ValueType));
            foreach (var t in s.Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries)) list.Add(One(t, f.ValueType));
            return list;
        }
    }
}
