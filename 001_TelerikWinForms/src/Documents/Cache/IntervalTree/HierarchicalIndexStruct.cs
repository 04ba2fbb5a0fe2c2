/*
 * Wraps a HierarchicalIndex in a struct so it meets IntervalNode's struct, IComparable constraint
 * on D; ordering and text both delegate to the wrapped index.
 */
using System;

namespace Telerik.WinForms.Documents.Cache.IntervalTree
{
    internal struct HierarchicalIndexStruct : IComparable<HierarchicalIndexStruct>
    {
        public HierarchicalIndex Index { get; set; }

        public int CompareTo(HierarchicalIndexStruct other)
        {
            return this.Index.CompareTo(other.Index);
        }

        public override string ToString()
        {
            return this.Index.ToString();
        }
    }
}
