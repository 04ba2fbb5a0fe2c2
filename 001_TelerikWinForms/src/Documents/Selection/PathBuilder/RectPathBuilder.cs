/*
 * Builds outline polygons from rectangles given line by line, top to bottom, and joins rectangles
 * whose edges touch into one polygon. Each Figure keeps its outline as a linked list of corner
 * points, and a MergeRegion marks a horizontal edge of that outline lying on the current line's
 * top Y. AddRect starts a new line when the rectangle's top lies more than EPS below the current
 * one, which closes open figures that do not reach it. It then merges the new rectangle with open
 * figures whose edge regions overlap its top edge along X. Gaps enclosed between two overlaps are
 * split off as their own figures, and GetFiguresAndStartNew returns all figures and resets the
 * builder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Selection.PathBuilder
{
    /// <summary>
    /// A polygon outline held as a linked list of points; MergingRegions caches its edges on one Y
    /// and is rebuilt by RecalculateMergingRegions after the outline or the current line changes.
    /// </summary>
    public class Figure : IEnumerable<PointF>
    {
        public RadLinkedList<PointF> Points;
        public List<MergeRegion> MergingRegions;

        public double BottomY;
        /// <summary>
        /// Tolerance for treating a point's Y as lying on the line passed to
        /// RecalculateMergingRegions.
        /// </summary>
        private static readonly double EPS = 0.1;

        /// <summary>
        /// Corners go top-left, top-right, bottom-right, bottom-left, so the top edge runs left to
        /// right and the bottom edge right to left.
        /// </summary>
        public Figure(RectangleF rect)
        {
            this.MergingRegions = new List<MergeRegion>();
            this.Points = new RadLinkedList<PointF>();

            this.Points.AddLast(new PointF(rect.Left, rect.Top));
            this.Points.AddLast(new PointF(rect.Right, rect.Top));
            this.Points.AddLast(new PointF(rect.Right, rect.Bottom));
            this.Points.AddLast(new PointF(rect.Left, rect.Bottom));
        }
        /// <summary>
        /// Wraps an existing chain of nodes, from head to tail, as a new outline; MergeFigures uses
        /// it for the gaps it cuts out.
        /// </summary>
        public Figure(RadLinkedListNode<PointF> head, RadLinkedListNode<PointF> tail)
        {
            this.MergingRegions = new List<MergeRegion>();
            this.Points = new RadLinkedList<PointF>(head, tail);
        }

        public IEnumerator<PointF> GetEnumerator()
        {
            return this.Points.GetEnumerator();
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.Points.GetEnumerator();
        }

        /// <summary>
        /// Pairs each point within EPS of newY with the point after it and skips that partner, so a
        /// point is in at most one region; the last node is never paired since it has no Next. For
        /// a fresh rectangle with newY equal to its top, only the top-left and top-right corners
        /// form a region.
        /// </summary>
        public void RecalculateMergingRegions(double newY)
        {
            this.MergingRegions.Clear();

            var node = this.Points.First;

            while (node != null)
            {
                PointF pt = node.Value;
                if (Math.Abs(pt.Y - newY) < Figure.EPS && node.Next != null)
                {
                    this.MergingRegions.Add(new MergeRegion(node, node.Next));
                    node = node.Next;
                }

                node = node.Next;
            }
        }

        /// <summary>
        /// Finds coordinates that occur more than once by sorting a copy by Y then X, then removes
        /// every node with such a coordinate, not only the extra copies, so a corner shared after a
        /// merge disappears from the outline. Comparison is exact, with no EPS.
        /// </summary>
        internal void ClearDuplicatedPoints()
        {
            List<PointF> points = new List<PointF>();
            foreach (PointF point in this.Points)
            {
                points.Add(point);
            }

            points.Sort((p1, p2) =>
                {
                    if (p1.Y != p2.Y)
                        return p1.Y.CompareTo(p2.Y);
                    return p1.X.CompareTo(p2.X);
                });

            for (int i = 1; i < points.Count; i++)
            {
                if (points[i - 1] == points[i])
                {
                    var node = Points.First;
                    while (node != null)
                    {
                        PointF nodePoint = node.Value;
                        if (nodePoint.X == points[i].X && nodePoint.Y == points[i].Y)
                        {
                            // The next node is taken before the removal so the walk can go on past
                            // the removed node.
                            var nodeCursor = node.Next;
                            this.Points.RemoveRange(node, node);
                            node = nodeCursor;
                            continue;
                        }

                        node = node.Next;
                    }
                }
            }
        }
    }

    /// <summary>
    /// Two consecutive outline nodes on the current line; Left and Right order them by X, and on
    /// equal X the second node counts as Left.
    /// </summary>
    public class MergeRegion
    {
        public RadLinkedListNode<PointF> First { get; private set; }
        public RadLinkedListNode<PointF> Second { get; private set; }
        public RadLinkedListNode<PointF> Left { get; private set; }
        public RadLinkedListNode<PointF> Right { get; private set; }

        public MergeRegion(RadLinkedListNode<PointF> first, RadLinkedListNode<PointF> second)
        {
            this.First = first;
            this.Second = second;

            if (this.First.Value.X < this.Second.Value.X)
            {
                this.Left = this.First;
                this.Right = this.Second;
            }
            else
            {
                this.Left = this.Second;
                this.Right = this.First;
            }
        }
    }

    /// <summary>
    /// Figures holds outlines still open to merging with later rectangles; FinishedFigures holds
    /// outlines closed by EndLine or cut out as gaps.
    /// </summary>
    public class RectPathBuilder
    {
        /// <summary>
        /// Tolerance for deciding whether a rectangle starts a new line.
        /// </summary>
        static readonly float EPS = 0.1f;
        /// <summary>
        /// Holds the top Y of the current line; starting at float.MinValue makes the first AddRect
        /// always start a line.
        /// </summary>
        float lastBottom = float.MinValue;

        List<Figure> FinishedFigures = new List<Figure>();
        List<Figure> Figures = new List<Figure>();

        public RectPathBuilder()
        {
        }

        public void AddRect(RectangleF rect)
        {
            // Rectangles within EPS of the current line count as the same line. EndLine runs after
            // lastBottom is updated so it tests open figures against the new line's Y.
            if (rect.Top > lastBottom + EPS)
            {
                lastBottom = rect.Top;
                EndLine();
            }

            Figure fig = new Figure(rect);
            fig.RecalculateMergingRegions(rect.Top);
            // After a merge the rectangle's points belong to an existing figure, so it is not
            // added on its own.
            if (!IntersectWithMergingSegments(fig))
                Figures.Add(fig);
        }

        /// <summary>
        /// Lists open figures that overlap rect, ordered for merging by the X of their overlaps; a
        /// figure with several overlaps spans others between them, and the recursion lists those
        /// inner figures first. For example, A overlapping at X 0 and 20 and B at X 10 sort as A,
        /// B, A; A's first entry recurses to add B, then adds A, giving B, A.
        /// </summary>
        IEnumerable<Figure> ListFiguresToIntersect(Figure rect)
        {
            var segments = new List<Tuple<Figure, float, bool>>();
            foreach (Figure fig in Figures)
            {
                List<Tuple<MergeRegion, MergeRegion>> asList = GetIntersectingSegments(fig, rect);
                if (asList.Count > 0)
                {
                    // A figure with more than one overlap gets an opening entry at its first
                    // overlap and a closing entry at its last.
                    var doubleSpan = asList.Count > 1;
                    segments.Add(new Tuple<Figure, float, bool>(fig, asList[0].Item1.First.Value.X, doubleSpan));
                    if (doubleSpan)
                        segments.Add(new Tuple<Figure, float, bool>(fig, asList[asList.Count - 1].Item1.First.Value.X, doubleSpan));
                }
            }

            segments.Sort((s1, s2) => s1.Item2.CompareTo(s2.Item2));
            var head = 0;
            
            Action<List<Figure>> enumerateUntilEnd = null;
            enumerateUntilEnd = new Action<List<Figure>>(list =>
                {
                    if (head >= segments.Count)
                        return;

                    if (segments[head].Item3)
                    {
                        //if doubleSpan
                        var fig = segments[head].Item1;
                        head++;
                        // Consumes nested entries until this figure's closing entry, then adds the
                        // figure and steps past that entry.
                        while (segments[head].Item1 != fig)
                            enumerateUntilEnd(list);
                        list.Add(fig);
                        head++;
                    }
                    else
                    {
                        list.Add(segments[head].Item1);
                        head++;
                    }
                });

            var result = new List<Figure>();
            while (head < segments.Count)
                enumerateUntilEnd(result);

            return result;
        }

        /// <summary>
        /// Merges rect into each listed figure in turn; after each merge the combined figure
        /// becomes rect, so the next figure absorbs everything merged so far. Figures absorbed into
        /// a later one are removed from Figures at the end, while the new rectangle itself never
        /// enters that list. Returns whether any merge happened.
        /// </summary>
        bool IntersectWithMergingSegments(Figure rect)
        {
            List<Figure> finishedFigure = new List<Figure>();
            bool condition = false;
            var y = ListFiguresToIntersect(rect);

            foreach (Figure fig in y)
            {
                var ints = GetIntersectingSegments(fig, rect);
                if (ints.Count >= 1)
                {
                    this.MergeFigures(fig, rect, ints);
                    fig.ClearDuplicatedPoints();
                    // Regions are rebuilt at the current line so the merged outline can meet later
                    // rectangles on this line.
                    fig.RecalculateMergingRegions(this.lastBottom);

                    if (condition)
                        finishedFigure.Add(rect);

                    condition = true;
                    rect = fig;
                }
            }

            foreach (Figure fig in finishedFigure)
            {
                this.Figures.Remove(fig);
            }

            return condition;
        }

        /// <summary>
        /// Joins rect's outline into fig using the overlaps in list, ordered by X, each pairing
        /// fig's region with rect's. Between two neighbouring overlaps, fig's nodes from next's
        /// Second to cur's First are cut out as a gap figure; when the overlaps use different
        /// regions of rect, rect's nodes between them close that gap. Then rect's chain is
        /// reordered at the first overlap and spliced into fig after the last overlap's fig node.
        /// </summary>
        void MergeFigures(Figure fig, Figure rect, List<Tuple<MergeRegion, MergeRegion>> list)
        {
            for (int i = 0; i < list.Count - 1; i++)
            {
                Tuple<MergeRegion, MergeRegion> cur = list[i];
                Tuple<MergeRegion, MergeRegion> next = list[i + 1];

                RadLinkedListNode<PointF> fromCurtainRect = next.Item1.Second;
                RadLinkedListNode<PointF> toCurtainRect = cur.Item1.First;
                fig.Points.RemoveRange(fromCurtainRect, toCurtainRect);
                Figure curtainRect = new Figure(fromCurtainRect, toCurtainRect);

                //curved points in between
                if (cur.Item2 != null && next.Item2 != null)
                {
                    if (cur.Item2 != next.Item2)
                    {
                        RadLinkedListNode<PointF> fromCurveRect = cur.Item2.Second;
                        RadLinkedListNode<PointF> toCurveRect = next.Item2.First;
                        rect.Points.RemoveRange(fromCurveRect, toCurveRect);
                        curtainRect.Points.AddRangeAfter(curtainRect.Points.Last, fromCurveRect, toCurveRect);
                    }

                    // The gap goes to FinishedFigures, not Figures, so later rectangles never
                    // merge with it.
                    this.FinishedFigures.Add(curtainRect);
                }
            }

            if (list[0].Item2 != null)
            {
                rect.Points.MoveNodes(rect.Points, rect.Points.First, list[0].Item2.First);
                fig.Points.AddRangeAfter(list[list.Count - 1].Item1.First, rect.Points.First, rect.Points.Last);
            }
        }

        /// <summary>
        /// Sweeps all region endpoints of both figures by X, counting open regions; when a left
        /// endpoint brings the count to two, the latest region of each figure overlaps and the pair
        /// is recorded. For fig1 [0,10] and fig2 [5,15]: 0 opens a, 5 opens b making two, so (a, b)
        /// is added; 10 and 15 close.
        /// </summary>
        static List<Tuple<MergeRegion, MergeRegion>> GetIntersectingSegments(Figure fig1, Figure fig2)
        {
            List<Tuple<MergeRegion, MergeRegion>> result = new List<Tuple<MergeRegion, MergeRegion>>();
            List<Tuple<Figure, RadLinkedListNode<PointF>, MergeRegion>> events = new List<Tuple<Figure, RadLinkedListNode<PointF>, MergeRegion>>();

            foreach (MergeRegion region in fig1.MergingRegions)
            {
                events.Add(new Tuple<Figure, RadLinkedListNode<PointF>, MergeRegion>(fig1, region.Left, region));
                events.Add(new Tuple<Figure, RadLinkedListNode<PointF>, MergeRegion>(fig1, region.Right, region));
            }

            foreach (MergeRegion region in fig2.MergingRegions)
            {
                events.Add(new Tuple<Figure, RadLinkedListNode<PointF>, MergeRegion>(fig2, region.Left, region));
                events.Add(new Tuple<Figure, RadLinkedListNode<PointF>, MergeRegion>(fig2, region.Right, region));
            }

            events.Sort((t1, t2) => t1.Item2.Value.X.CompareTo(t2.Item2.Value.X));

            MergeRegion a = null;
            MergeRegion b = null;

            int aCount = 0;
            foreach (var ev in events)
            {
                // Nodes are compared by reference, so an event is a left end only if it is that
                // region's Left node.
                if (ev.Item2 == ev.Item3.Left)
                {
                    aCount++;
                    if (ev.Item1 == fig1)
                        a = ev.Item3;
                    else
                        b = ev.Item3;

                    if (aCount == 2)
                        result.Add(new Tuple<MergeRegion, MergeRegion>(a, b));
                }
                else
                {
                    aCount--;
                }
            }

            return result;
        }

        /// <summary>
        /// Moves to FinishedFigures each open figure with no edge at the new line's Y, since only
        /// Figures are checked by later merges.
        /// </summary>
        void EndLine()
        {
            List<Figure> reducedFigure = new List<Figure>();
            foreach (Figure fig in this.Figures)
            {
                fig.RecalculateMergingRegions(lastBottom);
                if (fig.MergingRegions.Count == 0)
                    reducedFigure.Add(fig);
            }

            reducedFigure.ForEach((f) => this.Figures.Remove(f));
            this.FinishedFigures.AddRange(reducedFigure);
        }

        /// <summary>
        /// Open figures come first, then finished ones. The reset runs only when the caller
        /// enumerates past the last figure, because iterator code after the final yield runs then;
        /// stopping early leaves the builder's state as it was.
        /// </summary>
        public IEnumerable<IEnumerable<PointF>> GetFiguresAndStartNew()
        {
            foreach (Figure f in this.Figures)
                yield return f;

            foreach (Figure f in this.FinishedFigures)
                yield return f;

            this.lastBottom = float.MinValue;
            this.FinishedFigures.Clear();
            this.Figures.Clear();
        }
    }
}
