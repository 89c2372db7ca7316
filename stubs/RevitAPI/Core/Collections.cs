// Part of the Revit API stand-in: the API's set and array classes (2012 and 2015 forms side by side).
using System.Collections;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

namespace Autodesk.Revit.DB
{
    /// <summary>Base of the stand-in's sets: Insert/Erase/Contains/Size, For Each, ForwardIterator.</summary>
    public class RevitSet<T> : IEnumerable<T>
    {
        internal readonly List<T> Items = new List<T>();
        public virtual bool Insert(T item) { if (Items.Contains(item)) return false; Items.Add(item); return true; }
        public virtual int Erase(T item) => Items.Remove(item) ? 1 : 0;
        public bool Contains(T item) => Items.Contains(item);
        public virtual void Clear() => Items.Clear();
        public int Size => Items.Count;
        public bool IsEmpty => Items.Count == 0;
        public RevitIterator<T> ForwardIterator() => new RevitIterator<T>(Items);
        public RevitIterator<T> GetEnumerator() => ForwardIterator();
        IEnumerator<T> IEnumerable<T>.GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }
    /// <summary>Base of the stand-in's arrays: Append/Insert/Size, Item(i) and get_Item(i).</summary>
    public class RevitArray<T> : IEnumerable<T>
    {
        internal readonly List<T> Items = new List<T>();
        public void Append(T item) => Items.Add(item);
        public void Insert(T item, int index) => Items.Insert(index, item);
        public void Clear() => Items.Clear();
        public int Size => Items.Count;
        public bool IsEmpty => Items.Count == 0;
        public T get_Item(int index) => Items[index];
        /// <summary>
        /// Named ItemAt so that the indexer's accessor does not clash with the get_Item method
        /// above; C# callers still write a[i], but the property's name is ItemAt here, not Item as
        /// in Revit.
        /// </summary>
        [IndexerName("ItemAt")] public T this[int index] { get => Items[index]; set => Items[index] = value; }
        public RevitIterator<T> ForwardIterator() => new RevitIterator<T>(Items);
        public IEnumerator<T> GetEnumerator() => Items.GetEnumerator();
        IEnumerator IEnumerable.GetEnumerator() => Items.GetEnumerator();
    }
    public class RevitIterator<T> : IEnumerator<T>
    {
        readonly List<T> items; int i = -1;
        internal RevitIterator(List<T> items) { this.items = new List<T>(items); }
        public bool MoveNext() => ++i < items.Count;
        public void Reset() => i = -1;
        public T Current => items[i];
        object IEnumerator.Current => Current;
        public void Dispose() { }
    }
    public partial class ElementSet : RevitSet<Element> { }
    public partial class ElementSetIterator { }
    public partial class CategorySet : RevitSet<Category> { }
    public partial class ParameterSet : RevitSet<Parameter> { }
    public partial class ViewSet : RevitSet<View> { }
    public partial class ElementArray : RevitArray<Element> { }
    public partial class CurveArray : RevitArray<Curve> { }
    public partial class ReferenceArray : RevitArray<Reference> { }
}
