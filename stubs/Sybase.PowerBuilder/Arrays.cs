// Stand-in for the PowerBuilder .NET runtime: PowerScript arrays (1-based, unbounded or bounded,
// typed elements; reading past the end of an unbounded array gives the element type's default).
using System;
using System.Collections;
using System.Collections.Generic;

namespace Sybase.PowerBuilder
{
    public class PBArray : IEnumerable, ICloneable
    {
        public class ArrayBounds
        {
            public int[] Bounds;
            public bool Unbounded;
            public ArrayBounds(int[] bounds, bool unbounded) { Bounds = bounds; Unbounded = unbounded; }
            public ArrayBounds(int[] bounds) : this(bounds, false) { }
        }

        protected List<object> items = new List<object>();
        public Type ElementType { get; protected set; }
        internal int lower = 1, upper = -1; // upper < 0: unbounded

        public PBArray() : this(typeof(PBAny)) { }
        public PBArray(Type elementType) { ElementType = elementType; }
        public PBArray(Type elementType, ArrayBounds bounds, IEnumerable values) : this(elementType)
        {
            if (bounds != null && bounds.Bounds != null && bounds.Bounds.Length >= 2)
            {
                lower = bounds.Bounds[0]; upper = bounds.Bounds[1];
                for (int i = lower; i <= upper; i++) items.Add(NewElement());
            }
            if (values != null) { int i = 0; foreach (var v in values) items.SetOrAdd(i++, Convert(v), this); }
        }

        public int Count { get { return items.Count; } }
        public int LowerBound { get { return lower; } }
        public int UpperBoundValue { get { return upper >= 0 ? upper : lower + items.Count - 1; } }
        public bool IsBounded { get { return upper >= 0; } }

        internal object NewElement()
        {
            if (ElementType == null || ElementType == typeof(object)) return null;
            if (typeof(IPBValue).IsAssignableFrom(ElementType))
            {
                if (ElementType == typeof(PBAny)) return new PBAny();
                var t = ElementType.GetProperty("DefaultValue");
                return t != null ? t.GetValue(null, null) : Activator.CreateInstance(ElementType);
            }
            return null;
        }

        internal object Convert(object v)
        {
            if (ElementType == null || ElementType == typeof(object)) return v;
            if (ElementType == typeof(PBAny)) return v is PBAny ? ((PBAny)v).Clone() : new PBAny(v);
            if (typeof(IPBValue).IsAssignableFrom(ElementType))
            {
                if (v != null && v.GetType() == ElementType) return ((IPBValue)v).Clone();
                var e = (IPBValue)Activator.CreateInstance(ElementType);
                e.AssignFrom(v is PBAny ? ((PBAny)v).Value : v);
                return e;
            }
            return v is PBAny ? ((PBAny)v).Value : v;
        }

        int Slot(int index)
        {
            int i = index - lower;
            // Going outside the bounds throws a plain .NET IndexOutOfRangeException here, unlike
            // PowerScript, where this error is a RuntimeError that a catch of RuntimeError can
            // handle.
            if (i < 0 || (upper >= 0 && index > upper)) throw new IndexOutOfRangeException("Array boundary exceeded");
            return i;
        }

        /// <summary>Reads element i (1-based); past the end of an unbounded array the type's default.</summary>
        public object GetItem(int index)
        {
            int i = Slot(index);
            // Reading past the end of an unbounded array returns a fresh default element and does
            // not store it, so the size stays the same, unlike PowerScript, where reading a
            // variable-size array past its upper bound stops with an array boundary error.
            if (i >= items.Count) return NewElement();
            if (items[i] == null) items[i] = NewElement();
            return items[i];
        }
        public void SetItem(int index, object value)
        {
            int i = Slot(index);
            while (items.Count <= i) items.Add(NewElement());
            items[i] = Convert(value);
        }
        public object this[PBLong index] { get { return GetItem((int)index); } set { SetItem((int)index, value); } }
        public object this[PBLong index, bool extend] { get { if (extend) Extend(index); return GetItem((int)index); } set { SetItem((int)index, value); } }
        public int GetSize() { return items.Count; }
        /// <summary>Sets the element at the index to null.</summary>
        public void SetNull(params object[] index)
        {
            object i = index.Length == 1 && index[0] is Array ? ((Array)index[0]).GetValue(0) : index[0];
            int k = (int)new PBLong(i);
            Extend(k);
            var e = GetItem(k) as IPBValue;
            if (e != null) { e = e.Clone(); e.SetNull(); SetItem(k, e); } else SetItem(k, null);
        }
        /// <summary>A bounded copy with the given element type and bounds.</summary>
        public PBArray ToBounded(Type elementType, ArrayBounds bounds)
        {
            PBArray r = elementType == typeof(PBChar) ? new PBBoundedCharArray(bounds) : elementType == typeof(PBString) ? new PBBoundedStringArray(bounds)
                : elementType == typeof(PBLong) ? new PBBoundedLongArray(bounds) : elementType == typeof(PBAny) ? (PBArray)new PBBoundedAnyArray(bounds) : new PBBoundedArray(elementType, bounds);
            r.AssignFrom(this);
            return r;
        }
        public void SetNull() { items.Clear(); }
        public PBAny ToAny() { return new PBAny(this); }
        /// <summary>Fills the array from a .NET array (the wrappers hand arrays in and out this way).</summary>
        public void AssignTranspose(Array values, bool unused) { if (upper < 0) items.Clear(); int k = 0; foreach (var v in values) { if (upper >= 0 && k >= items.Count) break; items.SetOrAdd(k++, Convert(v), this); } }
        public void SetExplicit(Array values) { AssignTranspose(values, false); }
        /// <summary>Copies the elements into a .NET array as .NET values.</summary>
        public void ExportTranspose(Array target, bool unused)
        {
            var et = target.GetType().GetElementType();
            for (int i = 0; i < target.Length && i < items.Count; i++)
            {
                var raw = PBSystemFunctions.Raw(items[i]);
                target.SetValue(raw == null ? null : et.IsInstanceOfType(raw) ? raw : System.Convert.ChangeType(raw, et, System.Globalization.CultureInfo.InvariantCulture), i);
            }
        }

        /// <summary>Makes room for element index and returns it (used before an assignment).</summary>
        public int Extend(PBLong index) { int i = Slot((int)index); while (items.Count <= i) items.Add(NewElement()); return (int)index; }
        public void Add(object value) { items.Add(Convert(value)); }
        public void Clear() { items.Clear(); }

        /// <summary>Array assignment: takes a copy of the other array's elements.</summary>
        public virtual void AssignFrom(object other)
        {
            if (other is PBAny) other = ((PBAny)other).Value;
            var a = other as PBArray;
            if (upper < 0) items.Clear();
            if (a == null) return;
            int k = 0;
            foreach (var v in a.items)
            {
                if (upper >= 0) { if (k >= items.Count) break; items[k] = Convert(v); }
                else items.Add(Convert(v));
                k++;
            }
        }
        public PBArray ToUnbounded(Type elementType)
        {
            PBArray r = elementType == typeof(PBAny) ? new PBUnboundedAnyArray() : elementType == typeof(PBString) ? new PBUnboundedStringArray()
                : elementType == typeof(PBLong) ? (PBArray)new PBUnboundedLongArray() : new PBUnboundedArray(elementType);
            r.AssignFrom(this);
            return r;
        }
        public PBArray ToUnbounded() { return ToUnbounded(ElementType); }
        public virtual object Clone() { var r = (PBArray)MemberwiseClone(); r.items = new List<object>(items); return r; }
        public IEnumerator GetEnumerator() { return items.GetEnumerator(); }
        public object[] ToArray() { return items.ToArray(); }
    }

    static class ListExt
    {
        internal static void SetOrAdd(this List<object> l, int i, object v, PBArray a) { while (l.Count <= i) l.Add(a.NewElement()); l[i] = v; }
    }

    public class PBUnboundedArray : PBArray
    {
        public PBUnboundedArray() : base(typeof(PBAny)) { }
        public PBUnboundedArray(Type t) : base(t) { }
        public PBUnboundedArray(Type t, IEnumerable values) : base(t, null, values) { }
    }
    public class PBUnboundedAnyArray : PBUnboundedArray
    {
        public PBUnboundedAnyArray() : base(typeof(PBAny)) { }
        public PBUnboundedAnyArray(params object[] values) : base(typeof(PBAny), values) { }
    }
    public class PBUnboundedStringArray : PBUnboundedArray
    {
        public PBUnboundedStringArray() : base(typeof(PBString)) { }
        public PBUnboundedStringArray(params object[] values) : base(typeof(PBString), values) { }
    }
    public class PBUnboundedLongArray : PBUnboundedArray
    {
        public PBUnboundedLongArray() : base(typeof(PBLong)) { }
        public PBUnboundedLongArray(params object[] values) : base(typeof(PBLong), values) { }
    }
    public class PBUnboundedIntArray : PBUnboundedArray
    {
        public PBUnboundedIntArray() : base(typeof(PBInt)) { }
        public PBUnboundedIntArray(params object[] values) : base(typeof(PBInt), values) { }
    }
    public class PBUnboundedDecimalArray : PBUnboundedArray
    {
        public PBUnboundedDecimalArray() : base(typeof(PBDecimal)) { }
        public PBUnboundedDecimalArray(params object[] values) : base(typeof(PBDecimal), values) { }
    }
    public class PBUnboundedDoubleArray : PBUnboundedArray
    {
        public PBUnboundedDoubleArray() : base(typeof(PBDouble)) { }
        public PBUnboundedDoubleArray(params object[] values) : base(typeof(PBDouble), values) { }
    }
    public class PBUnboundedDateArray : PBUnboundedArray
    {
        public PBUnboundedDateArray() : base(typeof(PBDate)) { }
        public PBUnboundedDateArray(params object[] values) : base(typeof(PBDate), values) { }
    }
    public class PBUnboundedDateTimeArray : PBUnboundedArray
    {
        public PBUnboundedDateTimeArray() : base(typeof(PBDateTime)) { }
        public PBUnboundedDateTimeArray(params object[] values) : base(typeof(PBDateTime), values) { }
    }
    public class PBUnboundedTimeArray : PBUnboundedArray
    {
        public PBUnboundedTimeArray() : base(typeof(PBTime)) { }
        public PBUnboundedTimeArray(params object[] values) : base(typeof(PBTime), values) { }
    }
    public class PBUnboundedBooleanArray : PBUnboundedArray
    {
        public PBUnboundedBooleanArray() : base(typeof(PBBoolean)) { }
        public PBUnboundedBooleanArray(params object[] values) : base(typeof(PBBoolean), values) { }
    }
    public class PBUnboundedLongLongArray : PBUnboundedArray
    {
        public PBUnboundedLongLongArray() : base(typeof(PBLongLong)) { }
        public PBUnboundedLongLongArray(params object[] values) : base(typeof(PBLongLong), values) { }
    }
    public class PBBoundedArray : PBArray
    {
        public PBBoundedArray(Type t, ArrayBounds bounds) : base(t, bounds, null) { }
        public PBBoundedArray(Type t, ArrayBounds bounds, IEnumerable values) : base(t, bounds, values) { }
    }
    public class PBBoundedStringArray : PBBoundedArray
    {
        public PBBoundedStringArray(ArrayBounds bounds) : base(typeof(PBString), bounds) { }
        public PBBoundedStringArray(ArrayBounds bounds, params object[] values) : base(typeof(PBString), bounds, values) { }
    }
    public class PBBoundedLongArray : PBBoundedArray
    {
        public PBBoundedLongArray(ArrayBounds bounds) : base(typeof(PBLong), bounds) { }
        public PBBoundedLongArray(ArrayBounds bounds, params object[] values) : base(typeof(PBLong), bounds, values) { }
    }
    public class PBBoundedCharArray : PBBoundedArray
    {
        public PBBoundedCharArray(ArrayBounds bounds) : base(typeof(PBChar), bounds) { }
        public PBBoundedCharArray(ArrayBounds bounds, params object[] values) : base(typeof(PBChar), bounds, values) { }
    }
    public class PBBoundedAnyArray : PBBoundedArray
    {
        public PBBoundedAnyArray(ArrayBounds bounds) : base(typeof(PBAny), bounds) { }
        public PBBoundedAnyArray(ArrayBounds bounds, params object[] values) : base(typeof(PBAny), bounds, values) { }
    }
}
