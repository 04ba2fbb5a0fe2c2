/*
 * Hit-tests the layout tree: given a point in control coordinates, it finds the nearest inline box
 * the caret can rest on. GetLayoutBoxByPosition first narrows the search to the deepest container
 * whose bounds contain the point, falling back to the root, then scans that subtree for the best
 * leaf. The scan shares one currentSolution through ref parameters across recursive calls.
 * IsBetterSolution decides each replacement, preferring boxes on the same line that cover the
 * point horizontally, then vertical closeness of centers, then horizontal closeness. The search
 * skips boxes and lines lying above the point and stops once a line or child yields no
 * improvement.
 */
using System;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Utils;
using System.ComponentModel;

namespace Telerik.WinForms.Documents
{
    internal static class DocumentPositionLocationHelper
    {
        /// <summary>
        /// containingContainer stays null when no bounding container holds the point, and then the
        /// whole root is searched.
        /// </summary>
        public static LayoutBox GetLayoutBoxByPosition(PointF position, LayoutBox root)
        {
            LayoutBox containingContainer = null;
            GetContainingContainer(position, root, ref containingContainer);

            LayoutBox rootContainer = containingContainer;
            if (rootContainer == null)
            {
                rootContainer = root;
            }

            LayoutBox currentSolution = null;

            GetNearestLeafBoxByPosition(position, rootContainer, ref currentSolution);
            return currentSolution;
        }

        /// <summary>
        /// Only containers with children are considered. A container that bounds its children and
        /// holds the point is recorded and, unless it is a paragraph, searched deeper; scanning at
        /// this level then stops. A container that does not bound its children is searched without
        /// checking its rectangle, and the loop goes on to its siblings, so a later match can
        /// overwrite an earlier one.
        /// </summary>
        private static void GetContainingContainer(PointF position, LayoutBox root, ref LayoutBox containingContainer)
        {
            var boxes = root.ChildLayoutBoxes;
            foreach (LayoutBox container in boxes)
            {
                if (container.IsContainerBox && DocumentStructureCollection.HasChildren(container))
                {
                    if (container.BoundsChildBoxes)
                    {
                        if (container.ControlBoundingRectangle.Contains(position))
                        {
                            containingContainer = container;
                            if (!(container is ParagraphLayoutBox))
                            {
                                GetContainingContainer(position, container, ref containingContainer);
                            }
                            return;
                        }
                    }
                    else
                    {
                        if (!(container is ParagraphLayoutBox))
                        {
                            GetContainingContainer(position, container, ref containingContainer);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Returns true only when this call replaced currentSolution; currentSolution may already
        /// hold a box from an earlier call, so a paragraph's boxes must beat it, not just exist.
        /// </summary>
        static bool GetNearestLeafBoxByPosition(PointF position, LayoutBox root, ref LayoutBox currentSolution)
        {
            bool result = false;

            ParagraphLayoutBox rootParagraph = root as ParagraphLayoutBox;
            if (rootParagraph != null && rootParagraph.LineInfos.Any())
            {
                ParagraphLineInfo previousLine = null;
                var lastLine = rootParagraph.LineInfos.Last();

                foreach (ParagraphLineInfo lineInfo in rootParagraph.LineInfos)
                {
                    // Skips a line when both it and the line before end above the point and it is
                    // not the last line. Example with line bottoms 10, 20, 30, 40 and point Y 25:
                    // line one is checked because it has no predecessor, line two is skipped, and
                    // lines three and four are checked until one brings no improvement.
                    if (previousLine != null && lineInfo != lastLine &&
                        previousLine.GetLineBottom() < position.Y && lineInfo.GetLineBottom() < position.Y)
                    {
                        previousLine = lineInfo;
                        continue;
                    }

                    bool solutionFoundForLine = false;

                    var inline = lineInfo.FirstInlineBox;
                    // Walks sibling inline boxes until one belongs to another line, so only boxes
                    // of this line are compared.
                    while (inline != null && inline.LineInfo == lineInfo)
                    {
                        if (IsBetterSolution((InlineLayoutBox)currentSolution, inline, position))
                        {
                            currentSolution = inline;
                            result = true;
                            solutionFoundForLine = true;
                        }
                        inline = (InlineLayoutBox)DocumentStructureCollection.GetNextSibling(inline);
                    }
                    // Once an earlier line has supplied a solution, a line that improves nothing
                    // ends the scan of this paragraph.
                    if (result && !solutionFoundForLine)
                    {
                        break;
                    }
                    previousLine = lineInfo;
                }
                return result;
            }

            // Reached for non-paragraph roots and for paragraphs without lines. Children that have
            // no children of their own are never compared here; inline boxes are reached only
            // through paragraph lines.
            foreach (LayoutBox childBox in root.ChildLayoutBoxes)
            {
                if (DocumentStructureCollection.HasChildren(childBox))
                {
                    var nextChild = DocumentStructureCollection.GetNextSibling(childBox);
                    if (nextChild != null)
                    {
                        // A child is skipped when both it and the next sibling end above the
                        // point; the last child has no next sibling and is never skipped this way.
                        if (childBox.ControlBoundingRectangle.Bottom < position.Y && nextChild.ControlBoundingRectangle.Bottom < position.Y)
                        {
                            continue;
                        }
                    }
                    result = GetNearestLeafBoxByPosition(position, childBox, ref currentSolution);
                    // The first searched child that brings no improvement ends the scan, and
                    // result then reflects only that child.
                    if (!result)
                    {
                        break;
                    }
                }
            }

            return result;
        }
        
        [Browsable(false)]
        [Obsolete("Use GetLayoutBoxByPosition instead of this method.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal static LayoutBox GetLayoutBoxByPositionObsolete(PointF position, LayoutBox root)
        {
            LayoutBox currentSolution = null;

            GetNearestLeafBoxByPositionObsolete(position, root, ref currentSolution);

            return currentSolution;
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use GetNearestLeafBoxByPosition instead of this method.")]
        static bool GetNearestLeafBoxByPositionObsolete(PointF position, LayoutBox root, ref LayoutBox currentSolution)
        {
            bool result = false;

            foreach (LayoutBox childBox in root.ChildLayoutBoxes)
            {
                if (!childBox.IsContainerBox)
                {
                    if (IsBetterSolution((InlineLayoutBox)currentSolution, (InlineLayoutBox)childBox, position))
                    {
                        currentSolution = childBox;
                        result = true;
                    }
                }
                else
                {
                    result = GetNearestLeafBoxByPosition(position, childBox, ref currentSolution);
                    if (!result)
                    {
                        break;
                    }
                }
            }

            return result;
        }

            
        /// <summary>
        /// Ranks a candidate inline box against the current one for the point; currentSolution may
        /// be null.
        /// </summary>
        static bool IsBetterSolution(InlineLayoutBox currentSolution, InlineLayoutBox candidateSolution, PointF position)
        {
            // A candidate that is not a valid caret position never wins, and the first valid
            // candidate wins when nothing is chosen yet.
            if (!candidateSolution.IsValidPosition)
                return false;

            if (currentSolution == null)
                return true;

            PointF currentSolutionCenter = GetCenter(currentSolution);
            PointF candidateSolutionCenter = GetCenter(candidateSolution);

            // On different lines the vertical distance of centers decides, and when the two
            // distances are close by DoubleUtil.AreClose the horizontal center distance breaks the
            // tie. Example: point Y 12, current center Y 10 and candidate center Y 30 give 2
            // against 18, so the current box is kept.
            float currentDistanceToPoint = Math.Abs(currentSolutionCenter.Y - position.Y);
            float candidateDistanceToPoint = Math.Abs(candidateSolutionCenter.Y - position.Y);

            // On the same line only X matters: a current box strictly spanning the point is kept,
            // a candidate spanning it inclusively wins, and otherwise the nearer left or right
            // edge decides.
            if (currentSolution.LineInfo == candidateSolution.LineInfo)
            {
                if (currentSolution.ControlBoundingRectangle.Left < position.X && currentSolution.ControlBoundingRectangle.Right > position.X)
                {
                    return false;
                }

                if (candidateSolution.ControlBoundingRectangle.Left <= position.X && candidateSolution.ControlBoundingRectangle.Right >= position.X)
                {
                    return true;
                }

                double currentLeftRightDifference = Math.Min(Math.Abs(currentSolution.ControlBoundingRectangle.Left - position.X), Math.Abs(currentSolution.ControlBoundingRectangle.Right - position.X));
                double candidateLeftRightDifference = Math.Min(Math.Abs(candidateSolution.ControlBoundingRectangle.Left - position.X), Math.Abs(candidateSolution.ControlBoundingRectangle.Right - position.X));
                return candidateLeftRightDifference < currentLeftRightDifference;
            }
            else if (DoubleUtil.AreClose(currentDistanceToPoint, candidateDistanceToPoint))
            {
                float currentDistanceToPointX = Math.Abs(currentSolutionCenter.X - position.X);
                float candidateDistanceToPointX = Math.Abs(candidateSolutionCenter.X - position.X);
                return candidateDistanceToPointX < currentDistanceToPointX;
            }

            return candidateDistanceToPoint < currentDistanceToPoint;
        }

        /// <summary>
        /// X is the box midpoint; Y is the larger of the line's vertical midpoint and the box's own
        /// center. Example: line top 100 and line height 20 give 110; with a box center of 105 the
        /// result is 110, so a short box on a tall line is measured from the line's middle.
        /// </summary>
        static PointF GetCenter(InlineLayoutBox layoutBox)
        {
            RectangleF boundingRectangle = layoutBox.ControlBoundingRectangle;
            float lineY = GetLineY(layoutBox, boundingRectangle);

            return new PointF(
                (boundingRectangle.Left + boundingRectangle.Right) / 2,
                Math.Max((lineY + (lineY + layoutBox.LineInfo.Height)) / 2, boundingRectangle.Center.Y));
        }

        internal static float GetLineY(InlineLayoutBox box)
        { 
            return GetLineY(box, box.ControlBoundingRectangle); 
        }

        /// <summary>
        /// Aligns baselines to find the line top: the line's baseline sits LineInfo.BaselineOffset
        /// below the line top and the box's baseline sits BaselineOffset below the box top.
        /// Example: box top 108, line baseline offset 16 and box baseline offset 8 give 108 - 8 =
        /// 100.
        /// </summary>
        static float GetLineY(InlineLayoutBox box, RectangleF boundingRectangle)
        {
            return boundingRectangle.Top - (box.LineInfo.BaselineOffset - box.BaselineOffset);
        }


        /// <summary>
        /// Squared Euclidean distance from the point to the nearest point of the rectangle; zero
        /// when the point is inside it or on an edge.
        /// </summary>
        static float GetSquaredDistanceFromPointToRectangle(RectangleF rectangle, PointF point)
        {
            float coefX = GetCoeficient(rectangle.Left, rectangle.Right, point.X);
            float coefY = GetCoeficient(rectangle.Top, rectangle.Bottom, point.Y);

            return coefX * coefX + coefY * coefY;
        }

        /// <summary>
        /// Distance along one axis from p to the interval a1..a2, zero inside it. Example: a1 10
        /// and a2 20 give 5 for p 25 and 6 for p 4.
        /// </summary>
        private static float GetCoeficient(float a1, float a2, float p)
        {
            if (p < a1)
                return a1 - p;
            if (p > a2)
                return p - a2;
            return 0;
        }
    }
}
