// Part of the Revit API stand-in (the CAD host is not rebuilt): connectors of ducts, pipes and fittings and the
// links between them. A duct or pipe has its two end connectors (0 at the start of its curve, 1 at the end; the
// flow runs in at 0 and out at 1 unless the model says otherwise); fittings and taps keep theirs in the
// document's connector table. Model file: a duct or pipe holds <conn i="0" to="15:1" dir="In"/> children (its
// connector 0 is joined to connector 1 of element 15, which a fitting gains at this end when it does not have it).
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Xml.Linq;

namespace Autodesk.Revit.DB
{
    /// <summary>Stand-in: the document's connectors beyond the ends of ducts and pipes, their directions and the links.</summary>
    internal class MepNet
    {
        internal class Data { public XYZ Origin; public ConnectorType Type = ConnectorType.End; }
        static readonly ConditionalWeakTable<Document, MepNet> nets = new ConditionalWeakTable<Document, MepNet>();
        internal static MepNet Of(Document d) => nets.GetValue(d, _ => new MepNet());
        internal readonly Dictionary<int, List<Data>> Extra = new Dictionary<int, List<Data>>();
        internal readonly Dictionary<(int, int), FlowDirectionType> Dirs = new Dictionary<(int, int), FlowDirectionType>();
        internal readonly List<((int, int), (int, int))> Links = new List<((int, int), (int, int))>();
        internal List<Data> ExtraOf(int id) => Extra.TryGetValue(id, out var l) ? l : Extra[id] = new List<Data>();
        /// <summary>A fitting read from a model file gains the connectors the ducts and pipes name, at their ends.</summary>
        internal void Complete(Element e)
        {
            if (e is MEPCurve) return;
            foreach (var l in Links)
                foreach (var (me, other) in new[] { (l.Item1, l.Item2), (l.Item2, l.Item1) })
                {
                    if (me.Item1 != e.Id.IntegerValue || Extra.TryGetValue(me.Item1, out var have) && have.Count > me.Item2) continue;
                    var curve = e.Document.GetElement(new ElementId(other.Item1)) as MEPCurve;
                    var list = ExtraOf(me.Item1);
                    while (curve != null && list.Count <= me.Item2) list.Add(new Data { Origin = new Connector(curve, other.Item2).Origin });
                }
        }
    }

    public partial class Connector
    {
        internal Connector(Element owner, int id) { Owner = owner; Id = id; }
        public Element Owner { get; }
        public int Id { get; }
        MepNet Net => MepNet.Of(Owner.Document);
        (int, int) Key => (Owner.Id.IntegerValue, Id);
        bool IsCurveEnd => Owner is MEPCurve && Id < 2;
        MepNet.Data Data { get { Net.Complete(Owner); return Net.ExtraOf(Owner.Id.IntegerValue)[Owner is MEPCurve ? Id - 2 : Id]; } }
        public ConnectorType ConnectorType => IsCurveEnd ? ConnectorType.End : Data.Type;
        public FlowDirectionType Direction => Net.Dirs.TryGetValue(Key, out var d) ? d : !IsCurveEnd ? FlowDirectionType.Bidirectional : Id == 0 ? FlowDirectionType.In : FlowDirectionType.Out;
        public ConnectorManager ConnectorManager => new ConnectorManager(Owner);
        /// <summary>Setting the origin of a duct's or pipe's end moves that end of its curve.</summary>
        public XYZ Origin
        {
            get => IsCurveEnd ? ((LocationCurve)Owner.Location).Curve.GetEndPoint(Id) : Data.Origin;
            set
            {
                if (IsCurveEnd)
                {
                    var lc = (LocationCurve)Owner.Location;
                    lc.Curve = Id == 0 ? Line.CreateBound(value, lc.Curve.GetEndPoint(1)) : Line.CreateBound(lc.Curve.GetEndPoint(0), value);
                    ((MEPCurve)Owner).UpdateLength();
                    return;
                }
                var d = Data; var old = d.Origin;
                Owner.Document.Record(Owner, () => d.Origin = old);
                d.Origin = value;
            }
        }
        public ConnectorSet AllRefs
        {
            get
            {
                var s = new ConnectorSet();
                foreach (var l in Net.Links)
                {
                    var other = l.Item1 == Key ? l.Item2 : l.Item2 == Key ? l.Item1 : ((int, int)?)null;
                    var e = other == null ? null : Owner.Document.GetElement(new ElementId(other.Value.Item1));
                    if (e != null) s.Insert(new Connector(e, other.Value.Item2));
                }
                return s;
            }
        }
        public bool IsConnected => AllRefs.Size > 0;
        public bool IsConnectedTo(Connector c) => AllRefs.Contains(c);
        public void ConnectTo(Connector c)
        {
            if (IsConnectedTo(c)) return;
            var links = Net.Links; var l = (Key, c.Key);
            Owner.Document.Record(Owner, () => links.Remove(l));
            links.Add(l);
        }
        public override bool Equals(object o) => o is Connector c && c.Key == Key;
        public override int GetHashCode() => Key.GetHashCode();

        /// <summary>Stand-in: a new connector of a fitting (or a tap connector along a duct or pipe).</summary>
        internal static Connector Add(Element owner, XYZ origin, ConnectorType type = ConnectorType.End)
        {
            var list = MepNet.Of(owner.Document).ExtraOf(owner.Id.IntegerValue);
            list.Add(new MepNet.Data { Origin = origin, Type = type });
            return new Connector(owner, list.Count - 1 + (owner is MEPCurve ? 2 : 0));
        }
    }

    public partial class ConnectorManager
    {
        internal ConnectorManager(Element owner) { Owner = owner; }
        public Element Owner { get; }
        public ConnectorSet Connectors
        {
            get
            {
                var s = new ConnectorSet();
                var net = MepNet.Of(Owner.Document); net.Complete(Owner);
                int n = (Owner is MEPCurve ? 2 : 0) + (net.Extra.TryGetValue(Owner.Id.IntegerValue, out var l) ? l.Count : 0);
                for (int i = 0; i < n; i++) s.Insert(new Connector(Owner, i));
                return s;
            }
        }
        public Connector Lookup(int index) => Connectors.FirstOrDefault(c => c.Id == index);
    }

    public partial class MEPModel
    {
        public ConnectorManager ConnectorManager { get; internal set; }
    }
    public partial class FamilyInstance
    {
        /// <summary>The fitting part of an instance that has connectors; null for one that has none.</summary>
        public MEPModel MEPModel { get { if (Document == null) return null; var net = MepNet.Of(Document); net.Complete(this); return net.Extra.ContainsKey(Id.IntegerValue) ? new MEPModel { ConnectorManager = new ConnectorManager(this) } : null; } }
    }

    public partial class MEPCurve
    {
        public ConnectorManager ConnectorManager => new ConnectorManager(this);
        /// <summary>The system whose network (its members and what is joined to them) holds this curve.</summary>
        public MEPSystem MEPSystem => Document.AllElements.OfType<MEPSystem>().FirstOrDefault(s => s.Network().Contains(this));
        double Size(string name) => LookupParameter(name)?.AsDouble() ?? throw new Autodesk.Revit.Exceptions.InvalidOperationException("The curve has no " + name + ".");
        /// <summary>From the "Diameter" parameter; a rectangular duct has none and throws, as in Revit.</summary>
        public double Diameter => Size("Diameter");
        public double Width => Size("Width");
        public double Height => Size("Height");
        /// <summary>Keeps the "Length" parameter at the curve's length.</summary>
        internal void UpdateLength()
        {
            (LookupParameter("Length") ?? AddParameter("Length", 0.0)).SetComputed(((LocationCurve)Location).Curve.Length);
        }
        protected internal override void ReadXml(XElement x)
        {
            var net = MepNet.Of(Document);
            foreach (var c in x.Elements("conn"))
            {
                int i = (int)c.Attribute("i");
                if (c.Attribute("dir") != null) net.Dirs[(Id.IntegerValue, i)] = (FlowDirectionType)Enum.Parse(typeof(FlowDirectionType), (string)c.Attribute("dir"));
                foreach (var to in ((string)c.Attribute("to") ?? "").Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries))
                {
                    var p = to.Split(':'); var other = (int.Parse(p[0]), int.Parse(p[1]));
                    if (!net.Links.Contains((other, (Id.IntegerValue, i)))) net.Links.Add(((Id.IntegerValue, i), other));
                }
            }
            if (Location is LocationCurve) UpdateLength();
        }
        protected internal override void WriteXml(XElement x)
        {
            foreach (Connector c in ConnectorManager.Connectors)
            {
                var refs = c.AllRefs.Select(r => r.Owner.Id + ":" + r.Id).ToList();
                var dir = MepNet.Of(Document).Dirs.TryGetValue((Id.IntegerValue, c.Id), out var d) ? (FlowDirectionType?)d : null;
                if (refs.Count == 0 && dir == null) continue;
                var cx = new XElement("conn", new XAttribute("i", c.Id));
                if (refs.Count > 0) cx.Add(new XAttribute("to", string.Join(" ", refs)));
                if (dir != null) cx.Add(new XAttribute("dir", dir));
                x.Add(cx);
            }
        }
    }
}
