/*
 * Builds and queries a centered interval tree. The constructor picks a center from all endpoints
 * and keeps the intervals that touch it in this node. It then recursively builds Left from
 * intervals wholly before the center and Right from those wholly after it. Stab finds entries
 * whose interval contains a point and Query finds those intersecting a range. Both skip this
 * node's scan when its total span cannot match, and descend only into children that can hold
 * matches.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Telerik.WinForms.Documents.Cache.IntervalTree
{
    internal class IntervalNode<T, D> where T : IIntervalProvider<D> where D : struct, IComparable<D>
    {
        /// <summary>
        /// Entries stored at this node, grouped by interval; entries whose intervals are equal as
        /// dictionary keys share one list.
        /// </summary>
        private readonly Dictionary<Interval<D>, List<T>> intervals;
        /// <summary>
        /// Sorted copy of intervals, built on the first Stab or Query and never rebuilt, which
        /// holds because intervals is only filled in the constructor.
        /// </summary>
        private List<KeyValuePair<Interval<D>, List<T>>> sortedIntervals;
        /// <summary>
        /// Smallest span covering every interval stored here, used to skip this node's scan; stays
        /// null when nothing is stored, as with an empty input.
        /// </summary>
        private readonly Interval<D> totalInterval;

        public D Center { get; set; }

        public IntervalNode<T, D> Left { get; set; }

        public IntervalNode<T, D> Right { get; set; }

        public IntervalNode()
        {
            this.intervals = new Dictionary<Interval<D>, List<T>>();
        }

        /// <summary>
        /// intervalDataList is enumerated twice, so it must yield the same items both times.
        /// </summary>
        public IntervalNode(IEnumerable<T> intervalDataList)
            : this()
        {
            List<D> nested = new List<D>();

            foreach (T interval in intervalDataList)
            {
                nested.Add(interval.Interval.Start);
                nested.Add(interval.Interval.End);
            }
            nested.Sort();

            // The median is the endpoint at index Count / 2, the upper one for an even count:
            // endpoints 1, 3, 5, 7 give center 5. An empty input makes GetMedian return null, so
            // the center falls back to default(D).
            this.Center = this.GetMedian(nested) ?? new D();

            List<T> left = new List<T>();
            List<T> right = new List<T>();

            foreach (T interval in intervalDataList)
            {
                D intervalEnd = interval.Interval.End;
                // An interval ending before the center goes left, one starting after it goes
                // right, and all others touch the center and stay here. With center 5, [1,3] goes
                // left, [6,9] goes right and [4,7] stays.
                if (intervalEnd.CompareTo(this.Center) < 0)
                {
                    left.Add(interval);
                }
                else
                {
                    D intervalStart = interval.Interval.Start;
                    if (intervalStart.CompareTo(this.Center) > 0)
                    {
                        right.Add(interval);
                    }
                    else
                    {
                        List<T> list;
                        if (!this.intervals.TryGetValue(interval.Interval, out list))
                        {
                            list = new List<T>();
                            this.intervals.Add(interval.Interval, list);
                        }
                        list.Add(interval);

                        // The first stored interval seeds totalInterval; each later one may widen
                        // its Start or End.
                        if (this.totalInterval == null)
                        {
                            this.totalInterval = new Interval<D>(interval.Interval.Start, interval.Interval.End);
                        }
                        else
                        {
                            D currentIntervalStart = this.totalInterval.Start;
                            if (currentIntervalStart.CompareTo(interval.Interval.Start) > 0)
                            {
                                this.totalInterval.Start = interval.Interval.Start;
                            }

                            D currentIntervalEnd = this.totalInterval.End;
                            if (currentIntervalEnd.CompareTo(interval.Interval.End) < 0)
                            {
                                this.totalInterval.End = interval.Interval.End;
                            }
                        }
                    }
                }
            }

            // Children are built only for non-empty sides, so Left or Right stays null when
            // nothing lies wholly on that side.
            if (left.Count > 0)
            {
                this.Left = new IntervalNode<T, D>(left);
            }

            if (right.Count > 0)
            {
                this.Right = new IntervalNode<T, D>(right);
            }
        }

        /// <summary>
        /// Orders pairs by their Interval&lt;D&gt; key with the default comparer; the early breaks
        /// in Stab and Query assume this puts lower starts first.
        /// </summary>
        private IEnumerable<KeyValuePair<Interval<D>, List<T>>> GetSortedIntervals()
        {
            if (this.sortedIntervals == null)
            {
                this.sortedIntervals = this.intervals.OrderBy(pair => pair.Key).ToList();
            }
            return this.sortedIntervals;
        }

        public List<T> Stab(D item, ContainConstrains constraint)
        {
            List<T> results = new List<T>();

            if (this.totalInterval != null && this.totalInterval.Contains(item, constraint))
            {
                foreach (KeyValuePair<Interval<D>, List<T>> pair in this.GetSortedIntervals())
                {
                    if (pair.Key.Contains(item, constraint))
                    {
                        results.AddRange(pair.Value);
                    }
                    else
                    {
                        D intervalStart = pair.Key.Start;
                        if (intervalStart.CompareTo(item) > 0)
                        {
                            //We reached an interval that was starting later than our item
                            //Since the intervals are sorted we should not find any other item containing that item
                            break;
                        }
                    }
                }
            }

            //Recursively for left and right
            if (item.CompareTo(this.Center) < 0 && this.Left != null)
            {
                // Only one side is searched. Left holds intervals ending before the center and
                // Right those starting after it, so a point below the center can only fall in Left
                // and a point above it only in Right. A point equal to the center falls in neither
                // child. With center 5, item 3 searches Left only.
                results.AddRange(this.Left.Stab(item, constraint));
            }
            else if (item.CompareTo(this.Center) > 0 && this.Right != null)
            {
                results.AddRange(this.Right.Stab(item, constraint));
            }

            return results;
        }

        public List<T> Query(Interval<D> target)
        {
            List<T> results = new List<T>();

            if (this.totalInterval != null && this.totalInterval.Intersects(target))
            {
                foreach (KeyValuePair<Interval<D>, List<T>> pair in this.GetSortedIntervals())
                {
                    if (pair.Key.Intersects(target))
                    {
                        results.AddRange(pair.Value);
                    }
                    else
                    {
                        D intervalStart = pair.Key.Start;
                        if (intervalStart.CompareTo(target.End) > 0)
                        {
                            //We reached an interval that was starting later than our target
                            //Since the intervals are sorted we should not find any other item that intersects with the target
                            break;
                        }
                    }
                }
            }

            //Recursively for left and right
            D intervalTargetStart = target.Start;
            // Unlike Stab, a range can reach both sides: Left is searched when the target starts
            // before the center, and Right when it ends after it. With center 5, target [2,8]
            // searches both sides and [6,8] searches only Right.
            if (intervalTargetStart.CompareTo(this.Center) < 0 && this.Left != null)
            {
                results.AddRange(this.Left.Query(target));
            }

            D intervalTargetEnd = target.End;
            if (intervalTargetEnd.CompareTo(this.Center) > 0 && this.Right != null)
            {
                results.AddRange(this.Right.Query(target));
            }

            return results;
        }

        private D? GetMedian(List<D> set)
        {
            if (set.Count > 0)
            {
                return set[set.Count / 2];
            }
            else
            {
                return new D?();
            }
        }

        /// <summary>
        /// Text for this node only: the center, then each interval as [start,end]:{(entry)...};
        /// children are not included.
        /// </summary>
        public override string ToString()
        {
            StringBuilder stringBuilder = new StringBuilder();
            stringBuilder.AppendFormat("{0}: ", this.Center);
            foreach (var item in this.intervals)
            {
                stringBuilder.AppendFormat("[{0},{1}]:{{", item.Key.Start, item.Key.End);
                foreach (var element in item.Value)
                {
                    stringBuilder.AppendFormat("({0})", element);
                }
                stringBuilder.Append("} ");
            }

            return stringBuilder.ToString();
        }
    }
}
