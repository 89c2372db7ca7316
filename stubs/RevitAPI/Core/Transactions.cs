// Part of the Revit API stand-in: transactions (RollBack undoes), updater registry, DocumentChanged.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Autodesk.Revit.DB
{
    public abstract partial class TransactionBase : IDisposable
    {
        protected readonly Document doc;
        internal TransactionScope Scope;
        readonly int kind;
        internal TransactionBase(Document d, int kind, string name) { doc = d; this.kind = kind; Name = name; }
        public string Name { get; set; }
        TransactionStatus status = TransactionStatus.Uninitialized;
        public bool HasStarted() => status == TransactionStatus.Started;
        public TransactionStatus Start()
        {
            if (status == TransactionStatus.Started) throw new Autodesk.Revit.Exceptions.InvalidOperationException("The transaction has already been started.");
            if (kind == TransactionScope.TransactionKind && doc.Scopes.Any(s => s.Kind != TransactionScope.GroupKind))
                throw new Autodesk.Revit.Exceptions.InvalidOperationException("Starting a new transaction is not permitted. It could be because another transaction already started and has not been completed yet.");
            Scope = new TransactionScope { Kind = kind, Name = Name };
            doc.Scopes.Add(Scope);
            return status = TransactionStatus.Started;
        }
        public TransactionStatus Start(string name) { Name = name; return Start(); }
        void CheckTop()
        {
            if (status != TransactionStatus.Started) throw new Autodesk.Revit.Exceptions.InvalidOperationException("The transaction has not been started yet.");
            if (doc.Scopes.LastOrDefault() != Scope) throw new Autodesk.Revit.Exceptions.InvalidOperationException("An inner transaction is still open.");
        }
        public TransactionStatus Commit()
        {
            CheckTop();
            if (kind == TransactionScope.TransactionKind) Updaters.Run(doc, Scope);
            doc.Scopes.Remove(Scope);
            var parent = doc.Scopes.LastOrDefault();
            if (parent != null) Scope.MergeInto(parent);
            if (kind == TransactionScope.TransactionKind) doc.Application.RaiseChanged(doc, Scope);
            return status = TransactionStatus.Committed;
        }
        public TransactionStatus RollBack()
        {
            CheckTop();
            doc.Scopes.Remove(Scope);
            for (int i = Scope.Undo.Count - 1; i >= 0; i--) Scope.Undo[i]();
            return status = TransactionStatus.RolledBack;
        }
        public void Dispose() { if (status == TransactionStatus.Started && doc.Scopes.Contains(Scope)) { while (doc.Scopes.Last() != Scope) doc.Scopes.RemoveAt(doc.Scopes.Count - 1); RollBack(); } }
    }
    public partial class Transaction : TransactionBase
    {
        public Transaction(Document d) : base(d, TransactionScope.TransactionKind, "") { }
        public Transaction(Document d, string name) : base(d, TransactionScope.TransactionKind, name) { }
    }
    public partial class TransactionGroup : TransactionBase
    {
        public TransactionGroup(Document d) : base(d, TransactionScope.GroupKind, "") { }
        public TransactionGroup(Document d, string name) : base(d, TransactionScope.GroupKind, name) { }
    }

    public partial class UpdaterId
    {
        public UpdaterId(AddInId addInId, Guid guid) { AddInId = addInId; Guid = guid; }
        public AddInId AddInId { get; }
        public Guid Guid { get; }
        public override bool Equals(object o) => o is UpdaterId u && u.Guid == Guid;
        public override int GetHashCode() => Guid.GetHashCode();
    }
    public partial class AddInId
    {
        public AddInId(Guid g) { Guid = g; }
        public Guid Guid { get; }
    }
    public partial class ChangeType
    {
        internal const int Any = 0, Addition = 1, Deletion = 2, ParameterChange = 3;
        internal readonly int Kind;
        internal ElementId ParameterId;
        internal ChangeType(int kind) { Kind = kind; }
    }
    public partial class UpdaterData
    {
        readonly Document doc; internal ICollection<ElementId> added, modified, deleted; internal List<ChangeType> triggered = new List<ChangeType>();
        internal UpdaterData(Document d) { doc = d; }
        public Document GetDocument() => doc;
        public ICollection<ElementId> GetAddedElementIds() => added;
        public ICollection<ElementId> GetModifiedElementIds() => modified;
        public ICollection<ElementId> GetDeletedElementIds() => deleted;
    }

    /// <summary>The updater registry: updaters run on Transaction.Commit with the changes that match their triggers.</summary>
    public static partial class UpdaterRegistry
    {
        internal class Trigger { public ElementFilter Filter; public ICollection<ElementId> Ids; public ChangeType Change; public Document Doc; }
        internal class Entry { public IUpdater Updater; public bool Enabled = true; public bool Optional; public Document Doc; public List<Trigger> Triggers = new List<Trigger>(); }
        internal static readonly Dictionary<UpdaterId, Entry> Entries = new Dictionary<UpdaterId, Entry>();
        static Entry Get(UpdaterId id) => Entries.TryGetValue(id, out var e) ? e : throw new Autodesk.Revit.Exceptions.ArgumentException("The updater is not registered.");
        public static void RegisterUpdater(IUpdater u) => RegisterUpdater(u, null, false);
        public static void RegisterUpdater(IUpdater u, bool isOptional) => RegisterUpdater(u, null, isOptional);
        public static void RegisterUpdater(IUpdater u, Document d) => RegisterUpdater(u, d, false);
        public static void RegisterUpdater(IUpdater u, Document d, bool isOptional)
        {
            if (Entries.ContainsKey(u.GetUpdaterId())) throw new Autodesk.Revit.Exceptions.ArgumentException("The updater is already registered.");
            Entries[u.GetUpdaterId()] = new Entry { Updater = u, Doc = d, Optional = isOptional };
        }
        public static bool IsUpdaterRegistered(UpdaterId id) => Entries.ContainsKey(id);
        /// <summary>
        /// The document argument is ignored in this stub, so this reports a registration made for
        /// any document; Revit answers for the given document only.
        /// </summary>
        public static bool IsUpdaterRegistered(UpdaterId id, Document d) => Entries.ContainsKey(id);
        public static void UnregisterUpdater(UpdaterId id) { Get(id); Entries.Remove(id); }
        /// <summary>
        /// The document argument is ignored in this stub and the updater is removed for every
        /// document, unlike Revit, which unregisters it only for the given document.
        /// </summary>
        public static void UnregisterUpdater(UpdaterId id, Document d) => UnregisterUpdater(id);
        public static void AddTrigger(UpdaterId id, ElementFilter f, ChangeType c) => Get(id).Triggers.Add(new Trigger { Filter = f, Change = c });
        public static void AddTrigger(UpdaterId id, Document d, ElementFilter f, ChangeType c) => Get(id).Triggers.Add(new Trigger { Filter = f, Change = c, Doc = d });
        public static void AddTrigger(UpdaterId id, Document d, ICollection<ElementId> ids, ChangeType c) => Get(id).Triggers.Add(new Trigger { Ids = ids, Change = c, Doc = d });
        public static void RemoveAllTriggers(UpdaterId id) => Get(id).Triggers.Clear();
        public static void EnableUpdater(UpdaterId id) => Get(id).Enabled = true;
        public static void DisableUpdater(UpdaterId id) => Get(id).Enabled = false;
    }
    static class Updaters
    {
        internal static void Run(Document doc, TransactionScope s)
        {
            foreach (var e in UpdaterRegistry.Entries.Values.ToList())
            {
                if (!e.Enabled || e.Doc != null && e.Doc != doc) continue;
                var data = new UpdaterData(doc) { added = new List<ElementId>(), modified = new List<ElementId>(), deleted = new List<ElementId>() };
                foreach (var t in e.Triggers.Where(t => t.Doc == null || t.Doc == doc))
                {
                    bool Match(Element el) => t.Ids != null ? t.Ids.Contains(el.Id) : t.Filter == null || t.Filter.PassesElement(el);
                    bool hit = false;
                    void Add(ICollection<ElementId> to, ElementId id) { hit = true; if (!to.Contains(id)) to.Add(id); }
                    if (t.Change.Kind == ChangeType.Addition) foreach (var id in s.Added) { var el = doc.GetElement(id); if (el != null && Match(el)) Add(data.added, id); }
                    if (t.Change.Kind == ChangeType.Deletion) foreach (var kv in s.Deleted) if (Match(kv.Value)) Add(data.deleted, kv.Key);
                    if (t.Change.Kind == ChangeType.Any || t.Change.Kind == ChangeType.ParameterChange)
                        foreach (var id in s.Modified)
                        {
                            var el = doc.GetElement(id);
                            if (el == null || !Match(el)) continue;
                            if (t.Change.Kind == ChangeType.ParameterChange && !(s.Params.TryGetValue(id, out var ps) && ps.Contains(t.Change.ParameterId))) continue;
                            Add(data.modified, id);
                        }
                    if (hit) data.triggered.Add(t.Change);
                }
                if (data.triggered.Count > 0) e.Updater.Execute(data);
            }
        }
    }
}
