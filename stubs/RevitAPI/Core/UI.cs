// Part of the Revit API stand-in: UI application/document, selection and TaskDialog answered from
// RevitStub.Answers, and ribbon objects that record what was added (RevitStub.Host.Ribbon prints them). Images are typed object: WPF does not run here.
using System;
using System.Collections.Generic;
using System.Linq;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI.Selection;

namespace Autodesk.Revit.UI
{
    public partial class ExternalCommandData
    {
        public UIApplication Application { get; set; }
        public View View => Application?.ActiveUIDocument?.Document.ActiveView;
    }
    public partial class UIApplication
    {
        public UIApplication(Autodesk.Revit.ApplicationServices.Application app) { Application = app; }
        public Autodesk.Revit.ApplicationServices.Application Application { get; }
        public UIDocument ActiveUIDocument { get; set; }
        /// <summary>
        /// Always zero in this stub, whereas Revit returns the handle of its main window.
        /// </summary>
        public IntPtr MainWindowHandle => IntPtr.Zero;
    }
    public partial class UIDocument
    {
        public UIDocument(Document d) { Document = d; Selection = new Selection.Selection(this); }
        public Document Document { get; }
        public Selection.Selection Selection { get; }
        public View ActiveView { get => Document.ActiveView; set => Document.ActiveView = value; }
        /// <summary>
        /// Does nothing in this stub; Revit shows the element by zooming a view to fit it.
        /// </summary>
        public void ShowElements(ElementId id) { }
        /// <summary>
        /// Does nothing in this stub either, unlike Revit, which zooms a view to fit the given
        /// elements.
        /// </summary>
        public void ShowElements(ICollection<ElementId> ids) { }
    }

    /// <summary>TaskDialog: prints what it shows and returns the next answer of RevitStub.Answers (else the default button).</summary>
    public partial class TaskDialog
    {
        public TaskDialog(string title) { Title = title; }
        public string Title { get; set; }
        public string MainInstruction { get; set; }
        public bool TitleAutoPrefix { get; set; } = true;
        public TaskDialogIcon MainIcon { get; set; }
        public TaskDialogCommonButtons CommonButtons { get; set; } = TaskDialogCommonButtons.Ok;
        public TaskDialogResult DefaultButton { get; set; }
        public TaskDialogResult Show()
        {
            RevitStub.Answers.Log($"TaskDialog [{Title}] {MainInstruction}");
            var a = RevitStub.Answers.NextDialog();
            if (a != null) return a.Value;
            if (DefaultButton != TaskDialogResult.None) return DefaultButton;
            return CommonButtons.HasFlag(TaskDialogCommonButtons.Ok) ? TaskDialogResult.Ok : CommonButtons.HasFlag(TaskDialogCommonButtons.Yes) ? TaskDialogResult.Yes : TaskDialogResult.Close;
        }
        public static TaskDialogResult Show(string title, string instruction) => new TaskDialog(title) { MainInstruction = instruction }.Show();
        public static TaskDialogResult Show(string title, string instruction, TaskDialogCommonButtons buttons) => new TaskDialog(title) { MainInstruction = instruction, CommonButtons = buttons }.Show();
        public static TaskDialogResult Show(string title, string instruction, TaskDialogCommonButtons buttons, TaskDialogResult defaultButton) => new TaskDialog(title) { MainInstruction = instruction, CommonButtons = buttons, DefaultButton = defaultButton }.Show();
    }

    // ribbon
    public partial class UIControlledApplication
    {
        public UIControlledApplication(Autodesk.Revit.ApplicationServices.ControlledApplication app) { ControlledApplication = app; }
        public Autodesk.Revit.ApplicationServices.ControlledApplication ControlledApplication { get; }
        public readonly List<string> Tabs = new List<string>();
        public readonly List<RibbonPanel> Panels = new List<RibbonPanel>();
        public void CreateRibbonTab(string name)
        {
            if (Tabs.Contains(name)) throw new Autodesk.Revit.Exceptions.ArgumentException("Tab with the same name already exists.");
            Tabs.Add(name);
        }
        public RibbonPanel CreateRibbonPanel(string name) => CreateRibbonPanel("Add-Ins", name);
        public RibbonPanel CreateRibbonPanel(string tab, string name)
        {
            if (tab != "Add-Ins" && !Tabs.Contains(tab)) throw new Autodesk.Revit.Exceptions.ArgumentException("The tab does not exist.");
            if (Panels.Any(p => p.Tab == tab && p.Name == name)) throw new Autodesk.Revit.Exceptions.ArgumentException("Panel with the same name already exists.");
            var p = new RibbonPanel { Tab = tab, Name = name, Title = name };
            Panels.Add(p); return p;
        }
        public List<RibbonPanel> GetRibbonPanels() => Panels.Where(p => p.Tab == "Add-Ins").ToList();
        public List<RibbonPanel> GetRibbonPanels(string tab) => Panels.Where(p => p.Tab == tab).ToList();
        public AddInId ActiveAddInId => ControlledApplication.ActiveAddInId;
    }
    public partial class RibbonPanel
    {
        public string Tab { get; internal set; }
        public string Name { get; set; }
        public string Title { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public readonly List<RibbonItem> Items = new List<RibbonItem>();
        void Check(RibbonItemData d) { if (Items.Any(i => i.Name == d.Name)) throw new Autodesk.Revit.Exceptions.ArgumentException($"An item named {d.Name} already exists in the panel."); }
        public RibbonItem AddItem(RibbonItemData d) { Check(d); var i = d.Build(); Items.Add(i); return i; }
        public IList<RibbonItem> AddStackedItems(RibbonItemData a, RibbonItemData b) => Stack(a, b);
        public IList<RibbonItem> AddStackedItems(RibbonItemData a, RibbonItemData b, RibbonItemData c) => Stack(a, b, c);
        IList<RibbonItem> Stack(params RibbonItemData[] d) { foreach (var x in d) Check(x); var l = d.Select(x => x.Build()).ToList(); foreach (var i in l) i.Stacked = true; Items.AddRange(l); return l; }
        public void AddSeparator() => Items.Add(new RibbonItem { Name = "---", ItemText = "---" });
    }
    public abstract partial class RibbonItemData
    {
        protected RibbonItemData(string name) { Name = name; }
        public string Name { get; set; }
        public string Text { get; set; }
        public string ToolTip { get; set; }
        public string LongDescription { get; set; }
        public ContextualHelp Help { get; internal set; }
        public void SetContextualHelp(ContextualHelp h) => Help = h;
        internal abstract RibbonItem Build();
        protected T Fill<T>(T i) where T : RibbonItem { i.Name = Name; i.ItemText = Text; i.ToolTip = ToolTip; i.LongDescription = LongDescription; i.Help = Help; return i; }
    }
    public abstract partial class ButtonData : RibbonItemData
    {
        protected ButtonData(string name, string text) : base(name) { Text = text; }
        public object LargeImage { get; set; }
        public object Image { get; set; }
    }
    public partial class PushButtonData : ButtonData
    {
        public PushButtonData(string name, string text, string assemblyName, string className) : base(name, text) { AssemblyName = assemblyName; ClassName = className; }
        public string AssemblyName { get; set; }
        public string ClassName { get; set; }
        public string AvailabilityClassName { get; set; }
        internal override RibbonItem Build() => Fill(new PushButton { AssemblyName = AssemblyName, ClassName = ClassName, LargeImage = LargeImage, Image = Image, AvailabilityClassName = AvailabilityClassName });
    }
    public partial class PulldownButtonData : ButtonData
    {
        public PulldownButtonData(string name, string text) : base(name, text) { }
        internal override RibbonItem Build() => Fill(new PulldownButton { LargeImage = LargeImage, Image = Image });
    }
    public partial class SplitButtonData : PulldownButtonData
    {
        public SplitButtonData(string name, string text) : base(name, text) { }
        internal override RibbonItem Build() => Fill(new SplitButton { LargeImage = LargeImage, Image = Image });
    }
    public partial class RibbonItem
    {
        public string Name { get; set; }
        public string ItemText { get; set; }
        public string ToolTip { get; set; }
        public string LongDescription { get; set; }
        public bool Enabled { get; set; } = true;
        public bool Visible { get; set; } = true;
        public bool Stacked { get; set; }
        public ContextualHelp Help { get; internal set; }
        public void SetContextualHelp(ContextualHelp h) => Help = h;
    }
    public partial class RibbonButton : RibbonItem
    {
        public object LargeImage { get; set; }
        public object Image { get; set; }
    }
    public partial class PushButton : RibbonButton
    {
        public string AssemblyName { get; set; }
        public string ClassName { get; set; }
        public string AvailabilityClassName { get; set; }
    }
    public partial class PulldownButton : RibbonButton
    {
        public readonly List<PushButton> Buttons = new List<PushButton>();
        public PushButton AddPushButton(PushButtonData d) { var b = (PushButton)d.Build(); Buttons.Add(b); return b; }
        /// <summary>
        /// Adds nothing in this stub, unlike Revit, which places a separator in the pulldown's list
        /// of buttons.
        /// </summary>
        public void AddSeparator() { }
    }
    public partial class SplitButton : PulldownButton
    {
    }
    public partial class ContextualHelp
    {
        public ContextualHelp(ContextualHelpType type, string path) { HelpType = type; HelpPath = path; }
        public ContextualHelpType HelpType { get; }
        public string HelpPath { get; set; }
    }
}

namespace Autodesk.Revit.UI.Selection
{
    /// <summary>Selection: the picks are the next answers of RevitStub.Answers; none left throws OperationCanceledException (Esc).</summary>
    public partial class Selection
    {
        readonly UIDocument uidoc;
        internal Selection(UIDocument u) { uidoc = u; }
        Document Doc => uidoc.Document;
        readonly List<ElementId> selected = new List<ElementId>();
        public void SetElementIds(ICollection<ElementId> ids) { selected.Clear(); selected.AddRange(ids); }
        /// <summary>2012 form: the selected elements as an ElementSet (adding to it selects).</summary>
        public SelElementSet Elements { get { var s = new SelElementSet(this); foreach (var id in selected) { var e = Doc.GetElement(id); if (e != null) s.Items.Add(e); } return s; } set { SetElementIds(value.Cast<Element>().Select(e => e.Id).ToList()); } }
        internal void Sync(SelElementSet s) => SetElementIds(s.Items.Select(e => e.Id).ToList());

        Reference Pick(ISelectionFilter filter, string prompt, ObjectType type = ObjectType.Element)
        {
            RevitStub.Answers.Log("Pick: " + prompt);
            while (true)
            {
                var r = RevitStub.Answers.NextPick(Doc) ?? throw new Autodesk.Revit.Exceptions.OperationCanceledException();
                var e = Doc.GetElement(r);
                if (filter == null || e != null && filter.AllowElement(e) && (type == ObjectType.Element || filter.AllowReference(r, r.GlobalPoint))) return r;
                RevitStub.Answers.Log($"Pick refused by the filter: {r.ElementId}");
            }
        }
        public Reference PickObject(ObjectType t) => Pick(null, "", t);
        public Reference PickObject(ObjectType t, string prompt) => Pick(null, prompt, t);
        public Reference PickObject(ObjectType t, ISelectionFilter f) => Pick(f, "", t);
        public Reference PickObject(ObjectType t, ISelectionFilter f, string prompt) => Pick(f, prompt, t);
        /// <summary>Takes picks until the answers' list is used up or holds a "finish" mark.</summary>
        public IList<Reference> PickObjects(ObjectType t, ISelectionFilter f = null, string prompt = "", IList<Reference> preSelected = null)
        {
            var l = new List<Reference>(preSelected ?? new List<Reference>());
            RevitStub.Answers.Log("PickObjects: " + prompt);
            while (RevitStub.Answers.HasPick()) { var r = RevitStub.Answers.NextPick(Doc); if (r == null) break; var e = Doc.GetElement(r); if (f == null || e != null && f.AllowElement(e)) l.Add(r); }
            if (l.Count == 0) throw new Autodesk.Revit.Exceptions.OperationCanceledException();
            return l;
        }
        public IList<Reference> PickObjects(ObjectType t, string prompt) => PickObjects(t, null, prompt);
        public XYZ PickPoint(string prompt = "") { RevitStub.Answers.Log("PickPoint: " + prompt); return RevitStub.Answers.NextPoint() ?? throw new Autodesk.Revit.Exceptions.OperationCanceledException(); }
    }
    /// <summary>The 2012 selection set: changes made to it change the selection.</summary>
    public partial class SelElementSet : ElementSet
    {
        readonly Selection owner;
        internal SelElementSet(Selection s) { owner = s; }
        public override bool Insert(Element e) { var r = base.Insert(e); owner.Sync(this); return r; }
        public override int Erase(Element e) { var r = base.Erase(e); owner.Sync(this); return r; }
        public override void Clear() { base.Clear(); owner.Sync(this); }
        public void Add(Element e) => Insert(e);
        public void Remove(Element e) => Erase(e);
    }
}
namespace Autodesk.Revit.DB
{
    public enum ElementReferenceType { REFERENCE_TYPE_NONE, REFERENCE_TYPE_SURFACE }
    public partial class Reference
    {
        public Reference(Element e) { ElementId = e.Id; }
        public Reference(ElementId id) { ElementId = id; }
        public ElementId ElementId { get; }
        public XYZ GlobalPoint { get; set; }
        public ElementReferenceType ElementReferenceType { get; set; } = ElementReferenceType.REFERENCE_TYPE_NONE;
        public GeometryObject GeometryObject { get; set; }
        public Element Element { get; set; }
    }
}
