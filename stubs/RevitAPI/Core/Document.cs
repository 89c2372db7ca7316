// Part of the Revit API stand-in (the CAD host is not rebuilt): the in-memory document.
// Elements live in a dictionary by id. Every change goes through Document.Record (undo action + change set),
// so Transaction.RollBack undoes it and updaters/DocumentChanged see it. When RequireTransaction is on
// (the host turns it on while a command runs), a change with no open transaction throws as Revit does.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.ApplicationServices;

namespace Autodesk.Revit.DB
{
    public partial class Document
    {
        internal readonly SortedDictionary<int, Element> Elements = new SortedDictionary<int, Element>();
        internal readonly List<TransactionScope> Scopes = new List<TransactionScope>();
        int nextId = 1000;
        public Document(Application app = null) { Application = app ?? new Application(); Application.Documents.Insert(this); }
        public Application Application { get; internal set; }
        public string PathName { get; set; } = "";
        string title;
        public string Title { get => title ?? System.IO.Path.GetFileNameWithoutExtension(PathName.Replace('\\', '/')); set => title = value; }
        public bool IsFamilyDocument { get; set; }
        public bool IsModified { get; set; }
        /// <summary>Stand-in: the project's display units (model file attributes lengthUnit / areaUnit).</summary>
        public DisplayUnitType LengthUnit { get; set; } = DisplayUnitType.DUT_MILLIMETERS;
        public DisplayUnitType AreaUnit { get; set; } = DisplayUnitType.DUT_SQUARE_METERS;
        public bool IsReadOnly { get; set; }
        /// <summary>Stand-in: changes outside an open transaction throw (set by the host while a command runs).</summary>
        public bool RequireTransaction { get; set; }
        public bool IsModifiable => Scopes.Any(s => s.Kind != TransactionScope.GroupKind);
        public Autodesk.Revit.Creation.Document Create => new Autodesk.Revit.Creation.Document(this);
        public View ActiveView { get; set; }
        public IEnumerable<Element> AllElements => Elements.Values;

        public Element GetElement(ElementId id) => id != null && Elements.TryGetValue(id.IntegerValue, out var e) ? e : null;
        public Element GetElement(string uniqueId) => Elements.Values.FirstOrDefault(e => e.UniqueId == uniqueId);
        public Element GetElement(Reference r) => r == null ? null : GetElement(r.ElementId);
        public Element Element(ElementId id) => GetElement(id);
        public Element Element(string uniqueId) => GetElement(uniqueId);
        public Element Element(Reference r) => GetElement(r);

        /// <summary>Adds an element (id taken from it when set and free, else the next free one); recorded for undo.</summary>
        public T AddElement<T>(T e) where T : Element
        {
            if (e.Id == null || e.Id == ElementId.InvalidElementId || Elements.ContainsKey(e.Id.IntegerValue)) e.Id = new ElementId(nextId);
            nextId = Math.Max(nextId, e.Id.IntegerValue + 1);
            e.Document = this;
            Record(e, () => Elements.Remove(e.Id.IntegerValue), ChangeKind.Added);
            Elements[e.Id.IntegerValue] = e;
            ParameterBindings.Apply(e);
            return e;
        }
        public ICollection<ElementId> Delete(ElementId id)
        {
            var e = GetElement(id);
            if (e == null) throw new Autodesk.Revit.Exceptions.ArgumentException("The element does not exist in the document.");
            var gone = new List<ElementId>();
            foreach (var d in Elements.Values.Where(x => x.HostId == id || x.OwnerViewId == id || x.GroupId == id).ToList()) gone.AddRange(Delete(d.Id));
            Record(e, () => Elements[id.IntegerValue] = e, ChangeKind.Deleted);
            Elements.Remove(id.IntegerValue);
            gone.Add(id);
            return gone;
        }
        public ICollection<ElementId> Delete(Element e) => Delete(e.Id);
        public ICollection<ElementId> Delete(ICollection<ElementId> ids) { var all = new List<ElementId>(); foreach (var id in ids.ToList()) if (GetElement(id) != null) all.AddRange(Delete(id)); return all; }
        public void Regenerate() { }

        internal enum ChangeKind { Added, Modified, Deleted }
        /// <summary>Every change of the model calls this: checks a transaction is open (when required), keeps the undo action and the change.</summary>
        public void Record(Element e, Action undo, ElementId parameterId = null) => Record(e, undo, ChangeKind.Modified, parameterId);
        internal void Record(Element e, Action undo, ChangeKind kind, ElementId parameterId = null)
        {
            if (loading) return;
            if (RequireTransaction && !IsModifiable)
                throw new Autodesk.Revit.Exceptions.ModificationOutsideTransactionException("Attempt to modify the model outside of transaction.");
            IsModified = true;
            var s = Scopes.LastOrDefault();
            if (s == null) return;
            s.Undo.Add(undo);
            s.Note(e, kind, parameterId);
        }
        bool loading;
        /// <summary>Stand-in: runs an action that builds the model (loading, test set-up) without transactions or change records.</summary>
        public void Build(Action a) { var old = loading; loading = true; try { a(); } finally { loading = old; } }

        public bool Close(bool saveModified = false) { Application.RaiseClosing(this); if (saveModified) Save(); Application.Documents.Erase(this); return true; }
        public void Save() { Application.RaiseSaving(this, false); RevitStub.ModelFile.Save(this, PathName); IsModified = false; Application.RaiseSaved(this, false); }
        public void SaveAs(string path) { var old = PathName; Application.RaiseSaving(this, true); PathName = path; title = null; RevitStub.ModelFile.Save(this, path); IsModified = false; Application.RaiseSaved(this, true, old); }
        public Settings Settings => settings ?? (settings = new Settings(this));
        Settings settings;
        public override string ToString() => Title;
    }
    public partial class Settings
    {
        readonly Document doc;
        internal Settings(Document d) { doc = d; }
        public Categories Categories => new Categories(doc);
    }

    /// <summary>One open Transaction / TransactionGroup: its undo actions and what it changed.</summary>
    public class TransactionScope
    {
        public const int TransactionKind = 0, GroupKind = 2;
        internal int Kind;
        internal string Name;
        internal List<Action> Undo = new List<Action>();
        internal readonly List<ElementId> Added = new List<ElementId>(), Modified = new List<ElementId>();
        internal readonly Dictionary<ElementId, Element> Deleted = new Dictionary<ElementId, Element>();
        internal readonly Dictionary<ElementId, HashSet<ElementId>> Params = new Dictionary<ElementId, HashSet<ElementId>>();
        internal void Note(Element e, Document.ChangeKind kind, ElementId param)
        {
            var id = e.Id;
            if (kind == Document.ChangeKind.Added) { if (!Added.Contains(id)) Added.Add(id); return; }
            if (kind == Document.ChangeKind.Deleted)
            {
                if (Added.Remove(id)) return;
                Modified.Remove(id); Deleted[id] = e; return;
            }
            if (!Added.Contains(id) && !Modified.Contains(id)) Modified.Add(id);
            if (param != null) { if (!Params.TryGetValue(id, out var set)) Params[id] = set = new HashSet<ElementId>(); set.Add(param); }
        }
        internal void MergeInto(TransactionScope p)
        {
            p.Undo.AddRange(Undo);
            foreach (var id in Added) p.Note(new Element { Id = id }, Document.ChangeKind.Added, null);
            foreach (var id in Modified) p.Note(new Element { Id = id }, Document.ChangeKind.Modified, null);
            foreach (var kv in Params) foreach (var pid in kv.Value) p.Note(new Element { Id = kv.Key }, Document.ChangeKind.Modified, pid);
            foreach (var kv in Deleted) p.Note(kv.Value, Document.ChangeKind.Deleted, null);
        }
    }
}
