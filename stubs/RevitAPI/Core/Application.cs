// Part of the Revit API stand-in: the application objects, their events, and the Creation factories.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.DB.Events;

namespace Autodesk.Revit.ApplicationServices
{
    public partial class ControlledApplication
    {
        public string SharedParametersFilename { get; set; } = "";
        public DocumentSet Documents { get; } = new DocumentSet();
        /// <summary>
        /// This stub gives a fixed id that callers may overwrite. In Revit the property is
        /// read-only and holds the id of the add-in whose code is running.
        /// </summary>
        public AddInId ActiveAddInId { get; set; } = new AddInId(new Guid("00000000-0000-0000-0000-0000000000a1"));
        public Autodesk.Revit.Creation.Application Create => new Autodesk.Revit.Creation.Application();
        public event EventHandler<DocumentOpenedEventArgs> DocumentOpened;
        public event EventHandler<DocumentCreatedEventArgs> DocumentCreated;
        public event EventHandler<DocumentChangedEventArgs> DocumentChanged;
        public event EventHandler<DocumentSavingEventArgs> DocumentSaving;
        public event EventHandler<DocumentSavedEventArgs> DocumentSaved;
        public event EventHandler<DocumentSavingAsEventArgs> DocumentSavingAs;
        public event EventHandler<DocumentSavedAsEventArgs> DocumentSavedAs;
        public event EventHandler<DocumentClosingEventArgs> DocumentClosing;
        internal void RaiseOpened(Document d) => DocumentOpened?.Invoke(this, new DocumentOpenedEventArgs(d));
        internal void RaiseChanged(Document d, TransactionScope s) => DocumentChanged?.Invoke(this, new DocumentChangedEventArgs(d, s));
        internal void RaiseSaving(Document d, bool asNew) { if (asNew) DocumentSavingAs?.Invoke(this, new DocumentSavingAsEventArgs(d)); else DocumentSaving?.Invoke(this, new DocumentSavingEventArgs(d)); }
        internal void RaiseSaved(Document d, bool asNew, string original = null) { if (asNew) DocumentSavedAs?.Invoke(this, new DocumentSavedAsEventArgs(d, original)); else DocumentSaved?.Invoke(this, new DocumentSavedEventArgs(d)); }
        internal void RaiseClosing(Document d) => DocumentClosing?.Invoke(this, new DocumentClosingEventArgs(d));
        /// <summary>Opens a model file (RevitStub.ModelFile format) and raises DocumentOpened.</summary>
        public Document OpenDocumentFile(string path) { var d = RevitStub.ModelFile.Load(path, (Application)this); RaiseOpened(d); return d; }
    }
    public partial class Application : ControlledApplication
    {
        /// <summary>
        /// This stub defaults to the Windows login name and lets callers set it. Revit reports the
        /// user name set in its own options, which can differ from the login name.
        /// </summary>
        public string Username { get; set; } = Environment.UserName;
        public DefinitionFile OpenSharedParameterFile() => DefinitionFile.Open(SharedParametersFilename);
    }
    public partial class DocumentSet : RevitSet<Document> { }
}

namespace Autodesk.Revit.DB.Events
{
    public partial class RevitAPIEventArgs : EventArgs { }
    public partial class DocumentEventArgs : RevitAPIEventArgs { public DocumentEventArgs(Document d) { Document = d; } public Document Document { get; } }
    public partial class DocumentOpenedEventArgs : DocumentEventArgs { public DocumentOpenedEventArgs(Document d) : base(d) { } }
    public partial class DocumentCreatedEventArgs : DocumentEventArgs { public DocumentCreatedEventArgs(Document d) : base(d) { } }
    public partial class DocumentSavingEventArgs : DocumentEventArgs { public DocumentSavingEventArgs(Document d) : base(d) { } }
    public partial class DocumentSavedEventArgs : DocumentEventArgs { public DocumentSavedEventArgs(Document d) : base(d) { } }
    public partial class DocumentSavingAsEventArgs : DocumentEventArgs { public DocumentSavingAsEventArgs(Document d) : base(d) { } public string PathName => Document.PathName; }
    public partial class DocumentSavedAsEventArgs : DocumentEventArgs { public DocumentSavedAsEventArgs(Document d, string original = null) : base(d) { OriginalPath = original; } public string PathName => Document.PathName; public string OriginalPath { get; } }
    public partial class DocumentClosingEventArgs : DocumentEventArgs { public DocumentClosingEventArgs(Document d) : base(d) { } }
    public partial class DocumentChangedEventArgs : RevitAPIEventArgs
    {
        readonly Document doc; readonly TransactionScope s;
        internal DocumentChangedEventArgs(Document d, TransactionScope scope) { doc = d; s = scope; }
        public Document GetDocument() => doc;
        public ICollection<ElementId> GetAddedElementIds() => s.Added.ToList();
        public ICollection<ElementId> GetModifiedElementIds() => s.Modified.ToList();
        public ICollection<ElementId> GetDeletedElementIds() => s.Deleted.Keys.ToList();
    }
}

namespace Autodesk.Revit.Creation
{
    /// <summary>Application.Create (2012 code builds geometry and sets through it).</summary>
    public partial class Application
    {
        public ElementSet NewElementSet() => new ElementSet();
        public CategorySet NewCategorySet() => new CategorySet();
        public CurveArray NewCurveArray() => new CurveArray();
        public InstanceBinding NewInstanceBinding(CategorySet c) => new InstanceBinding(c);
        public TypeBinding NewTypeBinding(CategorySet c) => new TypeBinding(c);
        public Options NewGeometryOptions() => new Options();
    }
    public partial class ItemFactoryBase { protected readonly Autodesk.Revit.DB.Document Doc; internal ItemFactoryBase(Autodesk.Revit.DB.Document d) { Doc = d; } }
    public partial class FamilyItemFactory : ItemFactoryBase { internal FamilyItemFactory(Autodesk.Revit.DB.Document d) : base(d) { } }
    /// <summary>Document.Create: each area adds the New* methods it needs (adding the element with Doc.AddElement).</summary>
    public partial class Document : FamilyItemFactory { internal Document(Autodesk.Revit.DB.Document d) : base(d) { } }
}
