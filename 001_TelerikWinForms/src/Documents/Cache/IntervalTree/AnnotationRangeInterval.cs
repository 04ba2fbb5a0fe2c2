/*
 * Turns an annotation range start into an interval-tree entry and keeps the marker so it can be
 * returned from a query. The interval's bounds are the hierarchical layout positions of the
 * range's start and end markers.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Cache.IntervalTree
{
    internal class AnnotationRangeInterval<T> : IIntervalProvider<HierarchicalIndexStruct> where T : AnnotationRangeStart
    {
        private readonly Interval<HierarchicalIndexStruct> interval;
        private readonly T annotationStart;

        public T AnnotationStart
        {
            get
            {
                return this.annotationStart;
            }
        }

        public Interval<HierarchicalIndexStruct> Interval
        {
            get
            {
                return this.interval;
            }
        }

        public AnnotationRangeInterval(T rangeStart)
        {
            Guard.ThrowExceptionIfNull(rangeStart, "rangeStart");

            // Both bounds come from each marker's first layout box, so the interval follows the
            // laid-out document. The start bound comes from the range start and the end bound from
            // its End marker.
            HierarchicalIndexStruct start = new HierarchicalIndexStruct();
            start.Index = HierarchicalIndex.GetHierarchicalIndexByBox(rangeStart.FirstLayoutBox, 0);

            HierarchicalIndexStruct end = new HierarchicalIndexStruct();
            end.Index = HierarchicalIndex.GetHierarchicalIndexByBox(rangeStart.End.FirstLayoutBox, 0);

            this.interval = new Interval<HierarchicalIndexStruct>(start, end);
            this.annotationStart = rangeStart;
        }
    }
}
