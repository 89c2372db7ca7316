// Part of the Revit API stand-in: what the host does for an add-in (run a command, start an application,
// print the ribbon) and the answers a run sets in place of a user (picks, points, TaskDialog buttons, forms).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using Autodesk.Revit.ApplicationServices;
using Autodesk.Revit.Attributes;
using Autodesk.Revit.DB;
using Autodesk.Revit.UI;
using Microsoft.Win32;
using WinForms = System.Windows.Forms;

namespace RevitStub
{
    public static class Host
    {
        /// <summary>The one application object (events subscribed by an add-in's OnStartup fire for documents opened later).</summary>
        public static Application App { get; set; } = new Application();
        public static Document Open(string modelFile) => App.OpenDocumentFile(modelFile);
        /// <summary>An empty document built in code (call doc.Build(() => ...) to add elements without transactions).</summary>
        public static Document NewDocument(string pathName = "") => new Document(App) { PathName = pathName };

        /// <summary>Runs a command as the host does: Manual mode must open its own transactions, Automatic is wrapped in one
        /// (committed on Succeeded, rolled back otherwise). Forms shown meanwhile are answered by Forms.</summary>
        public static Result RunCommand(IExternalCommand cmd, Document doc, out string message, ElementSet elements = null)
        {
            message = "";
            var ui = new UIApplication(doc.Application) { ActiveUIDocument = new UIDocument(doc) };
            ui.ActiveUIDocument.Selection.SetElementIds(Answers.Selected);
            var data = new ExternalCommandData { Application = ui };
            var mode = cmd.GetType().GetCustomAttribute<TransactionAttribute>()?.Mode ?? TransactionMode.Manual;
            Transaction t = null;
            if (mode == TransactionMode.Automatic) { t = new Transaction(doc, cmd.GetType().Name); t.Start(); }
            doc.RequireTransaction = mode != TransactionMode.Automatic;
            Forms.Start();
            try
            {
                var r = cmd.Execute(data, ref message, elements ?? new ElementSet());
                if (t != null) { if (r == Result.Succeeded) t.Commit(); else t.RollBack(); }
                return r;
            }
            finally
            {
                if (t != null && t.HasStarted()) t.RollBack();
                for (int i = doc.Scopes.Count - 1; i >= 0; i--)
                {   // as Revit does: a transaction the command left open is rolled back
                    var s = doc.Scopes[i]; Answers.Log("Transaction left open by the command, rolled back: " + s.Name);
                    doc.Scopes.RemoveAt(i);
                    for (int j = s.Undo.Count - 1; j >= 0; j--) s.Undo[j]();
                }
                doc.RequireTransaction = false;
            }
        }
        public static Result RunCommand(IExternalCommand cmd, Document doc) => RunCommand(cmd, doc, out _);

        /// <summary>What Windows gives every user and the add-ins rely on: a keyboard layout in HKCU\Keyboard Layout\Preload
        /// (Mono keeps HKCU in ~/.mono/registry), and a Desktop folder (Mono's file dialogs reopen the folder they last showed).</summary>
        public static void WindowsSettings()
        {
            using (var k = Registry.CurrentUser.CreateSubKey(@"Keyboard Layout\Preload"))
                if (k.GetValueNames().Length == 0) k.SetValue("1", "00000409");
            Directory.CreateDirectory(Environment.GetFolderPath(Environment.SpecialFolder.Desktop, Environment.SpecialFolderOption.DoNotVerify));
        }

        /// <summary>Calls OnStartup on a new UIControlledApplication; what it throws is returned, the ribbon stays as built so far.</summary>
        public static UIControlledApplication Start(IExternalApplication app, out Result result, out Exception error)
        {
            var ui = new UIControlledApplication(App);
            error = null; result = Result.Failed;
            Forms.Start();
            try { result = app.OnStartup(ui); } catch (Exception e) { error = e; }
            return ui;
        }

        /// <summary>The ribbon as text: tab / panel, then each item with its class, text, tooltip, help and image.</summary>
        public static string Ribbon(UIControlledApplication ui)
        {
            var sb = new StringBuilder();
            void Item(RibbonItem i, string indent)
            {
                sb.Append(indent).Append(i.GetType().Name).Append(" \"").Append(i.Name).Append("\" text=\"").Append(i.ItemText).Append('"');
                if (i is PushButton p) sb.Append(" class=").Append(p.ClassName).Append(" assembly=").Append(Path.GetFileName(p.AssemblyName ?? ""));
                if (!string.IsNullOrEmpty(i.ToolTip)) sb.Append(" tooltip=\"").Append(i.ToolTip).Append('"');
                if (i.Help != null) sb.Append(" help=").Append(i.Help.HelpPath);
                if (i is RibbonButton b && (b.LargeImage ?? b.Image) != null) sb.Append(" image");
                sb.AppendLine();
                if (i is PulldownButton pd) foreach (var c in pd.Buttons) Item(c, indent + "    ");
            }
            foreach (var p in ui.Panels)
            {
                sb.AppendLine($"[{p.Tab}] {p.Name}");
                foreach (var i in p.Items) Item(i, "  ");
            }
            return sb.ToString();
        }
    }

    /// <summary>Answers given in place of the user, taken in order. Host answers file, one per line:
    ///   select 12 13          the elements selected when the command starts
    ///   pick 1234 [x y z]     an element (with the picked point)
    ///   finish                ends a PickObjects
    ///   point x y z           PickPoint
    ///   dialog Yes            a TaskDialog button (TaskDialogResult name)
    ///   form NameOrType | control=value | grid=0,2 | click=button    (see Forms)
    ///   # comment</summary>
    public static class Answers
    {
        static readonly Queue<object> picks = new Queue<object>();
        static readonly Queue<XYZ> points = new Queue<XYZ>();
        static readonly Queue<TaskDialogResult> dialogs = new Queue<TaskDialogResult>();
        public static readonly List<string> Logged = new List<string>();
        public static void Log(string s) { Logged.Add(s); Console.WriteLine(s); }
        /// <summary>The elements selected before the command starts.</summary>
        public static readonly List<ElementId> Selected = new List<ElementId>();
        public static void Select(params int[] ids) { foreach (var i in ids) Selected.Add(new ElementId(i)); }
        public static void Reset() { Selected.Clear(); picks.Clear(); points.Clear(); dialogs.Clear(); Forms.Clear(); Logged.Clear(); }
        public static void Pick(params int[] ids) { foreach (var i in ids) picks.Enqueue(new ElementId(i)); }
        public static void Pick(ElementId id, XYZ at = null) => picks.Enqueue(new Reference(id) { GlobalPoint = at });
        public static void Pick(Reference r) => picks.Enqueue(r);
        public static void Finish() => picks.Enqueue("finish");
        public static void Point(XYZ p) => points.Enqueue(p);
        public static void Dialog(TaskDialogResult r) => dialogs.Enqueue(r);
        internal static bool HasPick() => picks.Count > 0;
        internal static Reference NextPick(Document doc)
        {
            if (picks.Count == 0) return null;
            var o = picks.Dequeue();
            if (o is Reference r) return r;
            if (o is ElementId id) { var e = doc.GetElement(id); return new Reference(id) { GlobalPoint = (e?.Location as LocationPoint)?.Point ?? ((e?.Location as LocationCurve)?.Curve.Evaluate(0.5, true)) }; }
            return null;
        }
        internal static XYZ NextPoint() => points.Count > 0 ? points.Dequeue() : null;
        internal static TaskDialogResult? NextDialog() => dialogs.Count > 0 ? dialogs.Dequeue() : (TaskDialogResult?)null;

        public static void LoadFile(string path)
        {
            foreach (var raw in File.ReadAllLines(path))
            {
                var line = raw.Trim();
                if (line.Length == 0 || line.StartsWith("#")) continue;
                var sp = line.IndexOf(' '); var word = sp < 0 ? line : line.Substring(0, sp); var rest = sp < 0 ? "" : line.Substring(sp + 1).Trim();
                var nums = rest.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
                double D(int i) => double.Parse(nums[i], CultureInfo.InvariantCulture);
                switch (word)
                {
                    case "pick": if (nums.Length >= 4) Pick(new ElementId(int.Parse(nums[0])), new XYZ(D(1), D(2), D(3))); else Pick(int.Parse(nums[0])); break;
                    case "finish": Finish(); break;
                    case "select": Select(nums.Select(int.Parse).ToArray()); break;
                    case "point": Point(new XYZ(D(0), D(1), D(2))); break;
                    case "dialog": Dialog((TaskDialogResult)Enum.Parse(typeof(TaskDialogResult), rest, true)); break;
                    case "form": Forms.AnswerLine(rest); break;
                    default: throw new FormatException("Unknown answer: " + line);
                }
            }
        }
    }

    /// <summary>Answers WinForms dialogs: a timer on the UI thread looks at the open forms; a form with an answer registered
    /// under its type name or Name gets it (once per answer), another is closed with its Cancel button (MessageBox: its first
    /// button), so nothing blocks under Xvfb. Every form seen is printed with its text.</summary>
    public static class Forms
    {
        static readonly Dictionary<string, Queue<Action<WinForms.Form>>> answers = new Dictionary<string, Queue<Action<WinForms.Form>>>();
        static readonly HashSet<WinForms.Form> seen = new HashSet<WinForms.Form>();
        static WinForms.Timer timer;
        public static void Clear() { answers.Clear(); seen.Clear(); }
        /// <summary>Registers an answer for the next form of that type name or Name.</summary>
        public static void Answer(string typeOrName, Action<WinForms.Form> action)
        {
            if (!answers.TryGetValue(typeOrName, out var q)) answers[typeOrName] = q = new Queue<Action<WinForms.Form>>();
            q.Enqueue(action);
        }
        /// <summary>"Name | ctl=value | grid=0,2 | click=btnOK": value sets Text, or Checked (true/false), Value (NumericUpDown),
        /// SelectedIndex (#n; a CheckedListBox ticks #n,m); a DataGridView=rows ticks the first check box column of those rows (selects them if it has none); click clicks a button by Name or Text;
        /// file=path fills a file dialog's name box.</summary>
        public static void AnswerLine(string line)
        {
            var parts = line.Split('|').Select(s => s.Trim()).ToList();
            var steps = parts.Skip(1).Where(s => s.Length > 0).ToList();
            // a form still open after its steps (its button does not close it) is closed, as nothing else would
            Answer(parts[0], f => { foreach (var s in steps) { var eq = s.IndexOf('='); Set(f, s.Substring(0, eq).Trim(), s.Substring(eq + 1).Trim()); } if (f.Visible) f.Close(); });
        }
        public static WinForms.Control Find(WinForms.Control root, string nameOrText) =>
            root.Controls.Find(nameOrText, true).FirstOrDefault() ?? All(root).FirstOrDefault(c => c.Text.Replace("&", "") == nameOrText);
        static IEnumerable<WinForms.Control> All(WinForms.Control c) => c.Controls.Cast<WinForms.Control>().SelectMany(x => new[] { x }.Concat(All(x)));
        public static void Set(WinForms.Form f, string name, string value)
        {
            if (name == "click") { var b = Find(f, value) ?? throw new ArgumentException($"No button {value} on {f.Name}"); if (b is WinForms.Button btn) btn.PerformClick(); else b.GetType().GetMethod("OnClick", BindingFlags.NonPublic | BindingFlags.Instance).Invoke(b, new object[] { EventArgs.Empty }); return; }
            // a file dialog's name box (Mono's has no control names): file=<path>, relative to the working folder
            if (name == "file") { All(f).OfType<WinForms.ComboBox>().First(x => x.DropDownStyle == WinForms.ComboBoxStyle.DropDown).Text = Path.GetFullPath(value); return; }
            var c = Find(f, name) ?? throw new ArgumentException($"No control {name} on {f.Name}");
            switch (c)
            {
                case WinForms.CheckBox cb: cb.Checked = bool.Parse(value); break;
                case WinForms.RadioButton rb: rb.Checked = bool.Parse(value); break;
                case WinForms.NumericUpDown n: n.Value = decimal.Parse(value, CultureInfo.InvariantCulture); break;
                case WinForms.CheckedListBox cl when value.StartsWith("#"): foreach (var i in value.Substring(1).Split(',')) cl.SetItemChecked(int.Parse(i), true); break;
                case WinForms.ListControl lc when value.StartsWith("#"): lc.SelectedIndex = int.Parse(value.Substring(1)); break;
                case WinForms.DataGridView g:
                    var col = g.Columns.Cast<WinForms.DataGridViewColumn>().FirstOrDefault(x => x is WinForms.DataGridViewCheckBoxColumn)?.Index;
                    if (col == null) g.ClearSelection();
                    foreach (var r in value.Split(',')) if (col == null) g.Rows[int.Parse(r)].Selected = true; else g.Rows[int.Parse(r)].Cells[col.Value].Value = true;
                    g.EndEdit(); break;
                default: c.Text = value; break;
            }
        }
        /// <summary>Starts the timer on the calling (UI) thread.</summary>
        public static void Start()
        {
            if (timer != null || Environment.GetEnvironmentVariable("DISPLAY") == null && Environment.OSVersion.Platform == PlatformID.Unix) return;
            timer = new WinForms.Timer { Interval = 300 };
            timer.Tick += (s, e) => Tick();
            timer.Start();
        }
        static void Tick()
        {
            foreach (var f in WinForms.Application.OpenForms.Cast<WinForms.Form>().ToList())
            {
                if (!f.Visible || !seen.Add(f)) continue;
                var text = f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance)?.GetValue(f) as string
                    ?? string.Join(" / ", All(f).OfType<WinForms.Label>().Select(l => l.Text).Where(t => t.Length > 0).Take(5));
                Answers.Log($"Form {f.GetType().Name} \"{f.Name}\" [{f.Text}] {text}");
                var q = new[] { f.GetType().Name, f.Name, f.GetType().FullName }.Select(k => answers.TryGetValue(k, out var a) && a.Count > 0 ? a : null).FirstOrDefault(a => a != null);
                // the timer does not tick again while this runs: another one answers the dialogs the answer opens
                var inner = new WinForms.Timer { Interval = 300 };
                inner.Tick += (s, e) => Tick();
                inner.Start();
                try
                {
                    if (q != null) { q.Dequeue()(f); continue; }
                    var cancel = f.CancelButton as WinForms.Button ?? All(f).OfType<WinForms.Button>().FirstOrDefault();
                    Answers.Log($"  closed with {(cancel == null ? "Close" : cancel.Text)}");
                    if (cancel != null) cancel.PerformClick();
                    if (f.Visible) { f.DialogResult = WinForms.DialogResult.Cancel; f.Close(); }
                }
                catch (Exception ex) { Answers.Log($"  answer failed: {ex.Message}"); f.DialogResult = WinForms.DialogResult.Cancel; f.Close(); }
                finally { inner.Dispose(); }
            }
        }
    }
}
