/*
 * Builds the background highlight shapes for the visible text on each viewport update.
 * UpdateUIViewPortOverride walks the visible span boxes in order and asks GetHighlightColor for
 * each box's color. It merges neighbouring boxes of the same color, line and direction into one
 * rectangle. AddNextBlock and CreateRectangleFigure turn each rectangle into a polygon inside the
 * geometry group of a Path from CreateNewPath, with a new Path for each color change.
 * GetHighlightColor reads the editor field, which is set at the start of each update.
 */
namespace Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers
{
    using System;
    using System.Linq;

    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Fields;
    using Telerik.WinForms.Documents.Model.Notes;
    using Telerik.WinForms.Documents.Model.Themes;
    using Telerik.WinForms.Documents.UI;
    using Telerik.WinControls.RichTextEditor.UI;

    /// <summary>
    /// Represents highlight decoration logic. Provides <see cref="DocumentEditor"/> with methods for drawing document highlight.
    /// </summary>
    public class HighlightingTextDecorationUILayer : DecorationUILayerBase
    {
        /// <summary>
        /// Owner of the presenter being updated, assigned at the start of UpdateUIViewPortOverride
        /// and read by GetHighlightColor for its comment and highlight settings.
        /// </summary>
        IDocumentEditorPresenterContainer editor;

        /// <summary>
        /// Gets the name of this layer. Used when storing user layers and querying for selected decoration layers of the <see cref="DocumentEditor"/>.
        /// </summary>
        public override string Name
        {
            get { return DefaultUILayers.HighlightDecoration; }
        }

        /// <summary>
        /// Hit testing is off so the highlight shapes do not take mouse input from the text
        /// beneath; the caller assigns the geometry to Data afterwards.
        /// </summary>
        Telerik.WinControls.RichTextEditor.UI.Path CreateNewPath(Telerik.WinControls.RichTextEditor.UI.Color highlightColor) 
        {
            System.Drawing.SolidBrush fill = new System.Drawing.SolidBrush(highlightColor);
            Telerik.WinControls.RichTextEditor.UI.Path path = new Telerik.WinControls.RichTextEditor.UI.Path();
            path.Fill = fill;
            path.IsHitTestVisible = false;

            return path;
        }

        /// <summary>
        /// Picks the color in fixed priority: a comment's highlight when comments are shown, then a
        /// fixed color for merge fields, then another for read-only ranges, each only when that
        /// highlight is switched on; otherwise it falls back to the span's own HighlightColor.
        /// </summary>
        Telerik.WinControls.RichTextEditor.UI.Color GetHighlightColor(SpanLayoutBox spanBox)
        {
            Span span = spanBox.AssociatedSpan;

            if (editor.ShowComments && Document.IsInComment(span))
            {
                var commentRangeStarts = Document.GetContainingAnnotationRanges<CommentRangeStart>(span, false);
                // Only the first containing comment range is used, so with overlapping comments
                // that comment's settings decide the color.
                CommentRangeEnd annotateRangeEnd = (CommentRangeEnd)commentRangeStarts.First().End;
                CommentAppearanceSettings settings = annotateRangeEnd.Comment.InitializeCommentSettingsFromPresenter(editor);
                return settings.HighlightColor;
            }
            if (editor.Document.ShowMergeFieldsHighlight && Document.IsInMergeField(span))
            {
                return Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 192, 192, 192);
            }
            if (editor.Document.ShowReadOnlyRangesHighlight && 
                Document.IsInAnnotationRange<ReadOnlyRangeStart>(span, false))
            {
                return Telerik.WinControls.RichTextEditor.UI.Color.FromArgb(255, 242, 242, 209);
            }
            return span.HighlightColor;
        }

        /// <summary>
        /// Updates the decoration elements and invalidates them when necessary and when the Viewport has changed it is applied.
        /// </summary>
        /// <param name="context">Provides context member for updating decoration elements.</param>
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            this.editor = context.Presenter.Owner;

            // State carried from box to box: the current color's group, the geometry for the next
            // rectangle and the rectangle being grown, plus the previous box's line, direction and
            // color. An empty rectangle means nothing is pending.
            Telerik.WinControls.RichTextEditor.UI.GeometryGroup geometryGroup = null;
            Telerik.WinControls.RichTextEditor.UI.PathGeometry pathGeometry = null;
            Telerik.WinForms.Documents.Model.RectangleF currentRectangle = RectangleF.Empty;
            Telerik.WinForms.Documents.Layout.ParagraphLineSegmentInfo previousLineSegmentInfo = null;
            bool? previousIsRtl = null;
            // Right edge of the first box of a right-to-left run, which grows leftwards from it.
            float rightMostXCoordinatate = 0f;
            Telerik.WinControls.RichTextEditor.UI.Color? previousHighlightColor = null;

            foreach (Telerik.WinForms.Documents.Layout.SpanLayoutBox spanBox in context.GetVisibleTextLayoutBoxes())
            {
                // Set when a new color run starts, so its first box is placed even if its
                // direction differs from the previous box.
                bool shouldUpdatePathGeometry = false;

                if (previousIsRtl == null)
                {
                    previousIsRtl = spanBox.IsRtl;
                }

                Telerik.WinControls.RichTextEditor.UI.Color highlightColor = GetHighlightColor(spanBox);

                if (highlightColor != Telerik.WinControls.RichTextEditor.UI.Colors.Transparent)
                {
                    // The pending rectangle is flushed into the old group before the group is
                    // replaced, so it keeps the old color. A transparent box does not reset
                    // previousHighlightColor, so the same color after a gap keeps adding to the
                    // same Path.
                    if (previousHighlightColor != highlightColor)
                    {
                        if (currentRectangle != RectangleF.Empty)
                        {
                            AddNextBlock(geometryGroup, ref pathGeometry, ref currentRectangle);
                        }

                        geometryGroup = new Telerik.WinControls.RichTextEditor.UI.GeometryGroup();
                        pathGeometry = new Telerik.WinControls.RichTextEditor.UI.PathGeometry();
                        currentRectangle = RectangleF.Empty;

                        Telerik.WinControls.RichTextEditor.UI.Path path = CreateNewPath(highlightColor);
                        path.Data = geometryGroup;
                        this.AddDecorationElement(path);
                        shouldUpdatePathGeometry = true;
                        previousHighlightColor = highlightColor;
                    }
                }

                // A rectangle never spans two line segments, so the pending one is flushed
                // whenever the line changes.
                if (spanBox.LineSegmentInfo != previousLineSegmentInfo)
                {
                    if (currentRectangle != RectangleF.Empty)
                    {
                        AddNextBlock(geometryGroup, ref pathGeometry, ref currentRectangle);
                    }
                    previousLineSegmentInfo = spanBox.LineSegmentInfo;
                }

                // Transparent boxes only close the pending rectangle, which is also why
                // AddNextBlock is never reached while geometryGroup is still null.
                if (highlightColor != Telerik.WinControls.RichTextEditor.UI.Colors.Transparent)
                {
                    if (spanBox.IsRtl == previousIsRtl || shouldUpdatePathGeometry)
                    {
                        RectangleF spanBoxDecorationBounds = spanBox.ControlBoundingRectangle;

                        if (currentRectangle == RectangleF.Empty)
                        {
                            if (spanBox.IsRtl)
                            {
                                rightMostXCoordinatate = spanBoxDecorationBounds.Right;
                            }
                            currentRectangle = spanBox.ControlBoundingRectangle;
                            // The rectangle covers the full line height: its top moves up by the
                            // gap between line and box baselines, e.g. box top 104, line offset
                            // 14, box offset 10 gives Y 100.
                            currentRectangle.Y = spanBoxDecorationBounds.Top - (spanBox.LineInfo.BaselineOffset - spanBox.BaselineOffset);
                            currentRectangle.Height = spanBox.LineInfo.Height;
                        }
                        else if (!spanBox.IsRtl)
                        {
                            // Left-to-right: keep X and stretch to the new box's right edge, e.g.
                            // X 10 and a box ending at 50 gives width 40.
                            currentRectangle.Width = (spanBoxDecorationBounds.X + spanBoxDecorationBounds.Width) - currentRectangle.X;
                        }
                        else
                        {
                            // Right-to-left boxes arrive further left, e.g. saved right edge 90
                            // and box X 60 gives X 60, width 30.
                            currentRectangle.X = spanBoxDecorationBounds.X;
                            currentRectangle.Width = rightMostXCoordinatate - spanBoxDecorationBounds.X;
                        }
                    }
                    else
                    {
                        // Direction changed within the same color: close the pending rectangle and
                        // restart from this box.
                        if (currentRectangle != RectangleF.Empty)
                        {
                            AddNextBlock(geometryGroup, ref pathGeometry, ref currentRectangle);
                        }

                        currentRectangle = RectangleF.Empty;

                        RectangleF spanBoxDecorationBounds = spanBox.ControlBoundingRectangle;

                        if (spanBox.IsRtl)
                        {
                            rightMostXCoordinatate = spanBoxDecorationBounds.Right;
                        }

                        currentRectangle = spanBox.ControlBoundingRectangle;
                        currentRectangle.Y = spanBoxDecorationBounds.Top - (spanBox.LineInfo.BaselineOffset - spanBox.BaselineOffset);
                        currentRectangle.Height = spanBox.LineInfo.Height;
                    }
                }
                else if (currentRectangle != RectangleF.Empty)
                {
                    AddNextBlock(geometryGroup, ref pathGeometry, ref currentRectangle);
                }
                previousIsRtl = spanBox.IsRtl;
            }

            // Flushes the last pending rectangle, which no later box would close.
            if (currentRectangle != RectangleF.Empty)
            {
                AddNextBlock(geometryGroup, ref pathGeometry, ref currentRectangle);
            }
        }

        /// <summary>
        /// Each rectangle becomes its own PathGeometry child of the group; the ref parameters hand
        /// back a new geometry and an empty rectangle.
        /// </summary>
        static void AddNextBlock(Telerik.WinControls.RichTextEditor.UI.GeometryGroup geometryGroup, ref Telerik.WinControls.RichTextEditor.UI.PathGeometry pathGeometry, ref RectangleF currentRectangle)
        {
            Telerik.WinControls.RichTextEditor.UI.PathFigure pathFigure = CreateRectangleFigure(currentRectangle);
            pathGeometry.Figures.Add(pathFigure);
            geometryGroup.Children.Add(pathGeometry);
            pathGeometry = new Telerik.WinControls.RichTextEditor.UI.PathGeometry();
            currentRectangle = RectangleF.Empty;
        }

        /// <summary>
        /// Closed, filled polygon from top-left down, across the bottom and up the right side;
        /// closing the figure supplies the top edge.
        /// </summary>
        static Telerik.WinControls.RichTextEditor.UI.PathFigure CreateRectangleFigure(RectangleF currentRectangle)
        {
            Telerik.WinControls.RichTextEditor.UI.PathFigure pathFigure = new Telerik.WinControls.RichTextEditor.UI.PathFigure();
            pathFigure.IsClosed = true;
            pathFigure.IsFilled = true;
            pathFigure.StartPoint = new Telerik.WinControls.RichTextEditor.UI.Point(currentRectangle.Left, currentRectangle.Top);

            Telerik.WinControls.RichTextEditor.UI.PolyLineSegment polyLineSegment = new Telerik.WinControls.RichTextEditor.UI.PolyLineSegment();
            polyLineSegment.Points.Add(new Telerik.WinControls.RichTextEditor.UI.Point(currentRectangle.Left, currentRectangle.Bottom));
            polyLineSegment.Points.Add(new Telerik.WinControls.RichTextEditor.UI.Point(currentRectangle.Right, currentRectangle.Bottom));
            polyLineSegment.Points.Add(new Telerik.WinControls.RichTextEditor.UI.Point(currentRectangle.Right, currentRectangle.Top));
			pathFigure.Segments.Add(polyLineSegment);

            return pathFigure;
        }
    }
}
