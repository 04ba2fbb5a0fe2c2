using System;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Cache.IntervalTree
{
    /// <summary>
    /// Which ends of an interval count as inside it when a point is tested.
    /// </summary>
    internal enum ContainConstrains
    {
        None,
        IncludeStartAndEnd,
    }

    /// <summary>
    /// An item that covers an interval of D.
    /// </summary>
    internal interface IIntervalProvider<D> where D : struct, IComparable<D>
    {
        Interval<D> Interval { get; }
    }

    /// <summary>
    /// The values from Start to End; ordered by Start, then End, and equal when both are.
    /// </summary>
    internal class Interval<D> : IComparable<Interval<D>> where D : struct, IComparable<D>
    {
        public Interval(D start, D end)
        {
            this.Start = start;
            this.End = end;
        }

        public D Start { get; set; }

        public D End { get; set; }

        /// <summary>
        /// True when the value lies strictly inside, or also on an end with IncludeStartAndEnd.
        /// </summary>
        public bool Contains(D item, ContainConstrains constraint)
        {
            int fromStart = item.CompareTo(this.Start);
            int toEnd = item.CompareTo(this.End);
            if (constraint == ContainConstrains.IncludeStartAndEnd)
            {
                return fromStart >= 0 && toEnd <= 0;
            }

            return fromStart > 0 && toEnd < 0;
        }

        /// <summary>
        /// True when the two intervals share at least one value (ends included).
        /// </summary>
        public bool Intersects(Interval<D> other)
        {
            return this.Start.CompareTo(other.End) <= 0 && other.Start.CompareTo(this.End) <= 0;
        }

        public int CompareTo(Interval<D> other)
        {
            int byStart = this.Start.CompareTo(other.Start);
            return byStart != 0 ? byStart : this.End.CompareTo(other.End);
        }

        public override bool Equals(object obj)
        {
            Interval<D> other = obj as Interval<D>;
            return other != null && this.Start.Equals(other.Start) && this.End.Equals(other.End);
        }

        public override int GetHashCode()
        {
            return this.Start.GetHashCode() ^ (this.End.GetHashCode() * 31);
        }
    }

    /// <summary>
    /// A centered interval tree: finds the items whose intervals hold a value or meet an interval.
    /// </summary>
    internal class IntervalTree<T, D> where T : IIntervalProvider<D> where D : struct, IComparable<D>
    {
        private readonly IntervalNode<T, D> root;

        public IntervalTree()
        {
            this.root = new IntervalNode<T, D>();
        }

        public IntervalTree(IEnumerable<T> items)
        {
            this.root = new IntervalNode<T, D>(items);
        }

        /// <summary>
        /// The items whose interval holds the value: strictly inside (Contains), or also on its start or end
        /// (ContainsStartAndEnd).
        /// </summary>
        public IEnumerable<T> Get(D value, StabMode mode)
        {
            return this.root.Stab(value, mode == StabMode.ContainsStartAndEnd ? ContainConstrains.IncludeStartAndEnd : ContainConstrains.None);
        }

        /// <summary>
        /// The items whose interval meets the interval from start to end.
        /// </summary>
        public IEnumerable<T> Get(D start, D end)
        {
            return this.root.Query(new Interval<D>(start, end));
        }
    }
}
