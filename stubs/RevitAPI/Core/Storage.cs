// Part of the Revit API stand-in: extensible storage (schemas in memory, entities kept on elements and
// written to the model file).
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB.ExtensibleStorage
{
    public enum AccessLevel { Public, Vendor, Application }
    public enum ContainerType { Simple, Array, Map }
    public partial class Schema
    {
        internal static readonly Dictionary<Guid, Schema> All = new Dictionary<Guid, Schema>();
        internal readonly List<Field> Fields = new List<Field>();
        public Guid GUID { get; internal set; }
        public string SchemaName { get; internal set; }
        public static Schema Lookup(Guid g) => All.TryGetValue(g, out var s) ? s : null;
        public static IList<Schema> ListSchemas() => All.Values.ToList();
        public Field GetField(string name) => Fields.FirstOrDefault(f => f.FieldName == name);
    }
    public partial class SchemaBuilder
    {
        readonly Schema s;
        public SchemaBuilder(Guid g) { s = new Schema { GUID = g }; }
        public SchemaBuilder SetSchemaName(string n) { s.SchemaName = n; return this; }
        /// <summary>
        /// The vendor id and read access level are dropped, so reads are never checked here, unlike
        /// Revit, which enforces them against the calling add-in.
        /// </summary>
        public SchemaBuilder SetVendorId(string v) => this;
        public SchemaBuilder SetReadAccessLevel(AccessLevel a) => this;
        AccessLevel write;
        public SchemaBuilder SetWriteAccessLevel(AccessLevel a) { write = a; return this; }
        FieldBuilder Add(string n, Type t, ContainerType c) { var f = new Field { FieldName = n, ValueType = t, ContainerType = c, Schema = s }; s.Fields.Add(f); return new FieldBuilder(f); }
        public FieldBuilder AddSimpleField(string name, Type t) => Add(name, t, ContainerType.Simple);
        public FieldBuilder AddArrayField(string name, Type t) => Add(name, t, ContainerType.Array);
        public Schema Finish()
        {
            if (Schema.All.ContainsKey(s.GUID)) throw new Autodesk.Revit.Exceptions.InvalidOperationException("A schema with this GUID already exists.");
            if (write == AccessLevel.Application) throw new Autodesk.Revit.Exceptions.InvalidOperationException("Application write access needs an application GUID, and none is set.");
            return Schema.All[s.GUID] = s;
        }
    }
    public partial class FieldBuilder
    {
        readonly Field f;
        internal FieldBuilder(Field f) { this.f = f; }
        public FieldBuilder SetDocumentation(string d) { f.Documentation = d; return this; }
        public FieldBuilder SetUnitType(UnitType u) => this;
    }
    public partial class Field
    {
        public string FieldName { get; internal set; }
        public Type ValueType { get; internal set; }
        public ContainerType ContainerType { get; internal set; }
        public Schema Schema { get; internal set; }
        public string Documentation { get; internal set; }
        public string GetName() => FieldName;
    }
    public partial class Entity
    {
        internal readonly Dictionary<string, object> Values = new Dictionary<string, object>();
        public Entity() { }
        public Entity(Schema s) { Schema = s; }
        public Entity(Guid g) { Schema = Schema.Lookup(g); }
        public Entity(Entity e) { Schema = e.Schema; foreach (var kv in e.Values) Values[kv.Key] = kv.Value; }
        public Schema Schema { get; }
        public Guid SchemaGUID => Schema?.GUID ?? Guid.Empty;
        public T Get<T>(string field) => Values.TryGetValue(field, out var v) && v is T t ? t : default;
        public T Get<T>(Field field) => Get<T>(field.FieldName);
        /// <summary>
        /// The display unit is ignored and the stored value comes back as is, unlike Revit, which
        /// converts it into that unit.
        /// </summary>
        public T Get<T>(string field, DisplayUnitType u) => Get<T>(field);
        public T Get<T>(Field field, DisplayUnitType u) => Get<T>(field.FieldName);
        /// <summary>
        /// Only the field's existence is checked here, not that the value's type matches the
        /// field's type, which Revit also requires.
        /// </summary>
        public void Set<T>(string field, T value) { if (Schema?.GetField(field) == null) throw new Autodesk.Revit.Exceptions.ArgumentException("No such field in the schema: " + field); Values[field] = value; }
        public void Set<T>(Field field, T value) => Set(field.FieldName, value);
        public void Set<T>(string field, T value, DisplayUnitType u) => Set(field, value);
        public void Set<T>(Field field, T value, DisplayUnitType u) => Set(field.FieldName, value);
        public void Clear(string field) => Values.Remove(field);
    }
}
namespace Autodesk.Revit.DB
{
    using Autodesk.Revit.DB.ExtensibleStorage;
    public partial class Element
    {
        internal readonly Dictionary<Guid, Entity> Entities = new Dictionary<Guid, Entity>();
        public Entity GetEntity(Schema s) => Entities.TryGetValue(s.GUID, out var e) ? new Entity(e) : new Entity();
        public void SetEntity(Entity e)
        {
            var g = e.Schema.GUID; var had = Entities.TryGetValue(g, out var old);
            Changing(() => { if (had) Entities[g] = old; else Entities.Remove(g); });
            Entities[g] = new Entity(e);
        }
    }
}
