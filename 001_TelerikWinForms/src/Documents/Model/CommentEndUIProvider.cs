/*
 * Draws three pieces for each comment end marker: a bracket beside the commented text, a connector
 * line running to the right, and an editable balloon holding the comment. CreateUIElements hands
 * these pieces out, UpdateUIElement sets their shape, stroke, colors and size, and
 * ArrangeUIElement places them on the canvas. The balloon's position comes from the DesiredY and
 * DesiredSize that CommentsPaneLayout worked out for the marker, read through GetBoxRectangle.
 * Each balloon has its own BalloonFocusContext, kept in the balloon's Tag, which ties balloon
 * focus to the owner's selected comment and active editor. ElementRemovingFromUI detaches that
 * context again.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Annotations;
using Telerik.WinControls.RichTextEditor.UI; using Binding = Telerik.WinControls.RichTextEditor.UI.Binding; using Canvas = Telerik.WinControls.RichTextEditor.UI.Canvas; using Colors = Telerik.WinControls.RichTextEditor.UI.Colors; using HorizontalAlignment = Telerik.WinControls.RichTextEditor.UI.HorizontalAlignment; using PropertyChangedCallback = Telerik.WinControls.PropertyChangedCallback; using RadProperty = Telerik.WinControls.RadProperty; using RadPropertyMetadata = Telerik.WinControls.RadPropertyMetadata;
using Point = Telerik.WinControls.RichTextEditor.UI.Point;

namespace Telerik.WinForms.Documents.Model
{
    public class CommentEndUIProvider
        : CommentUIProviderBase
    {
        /// <summary>
        /// Single shared instance returned by Instance. The class keeps no per-comment fields; all
        /// per-balloon state lives in BalloonFocusContext.
        /// </summary>
        static CommentEndUIProvider instance = new CommentEndUIProvider();
        /// <summary>
        /// Tag value that marks the connector polyline. UpdateUIElement and ArrangeUIElement treat
        /// any element that is not a balloon as a Polyline, and only the one with this tag is
        /// handled as the connector.
        /// </summary>
        const string CONNECTION_MARKER = "con";

        public static CommentUIProviderBase Instance
        {
            get
            {
                return instance;
            }
        }

        /// <summary>
        /// This is an iterator, so nothing runs until the result is enumerated, and with a null
        /// pool it yields no elements at all. Otherwise it yields the bracket, the connector and
        /// the balloon in that order. The balloon comes from the general pool and is bound to the
        /// marker's comment.
        /// </summary>
        public override IEnumerable<FrameworkElement> CreateUIElements(Telerik.WinForms.Documents.UI.IUILayerContainer pagePresenter, AnnotationMarkerLayoutBox markerBox, Telerik.WinForms.Documents.UI.ObjectPool pool, RectangleF viewPort)
        {
            if (pool != null)
            {
                CommentRangeEnd commentRangeEnd = (CommentRangeEnd)markerBox.AssociatedAnnotationMarker;

                FrameworkElement borderBracket = GetBorderBracket(markerBox);
                yield return borderBracket;

                Polyline connection = CreateBaloonConnectionUI();
                yield return connection;

                Telerik.WinForms.Documents.UI.Annotations.CommentBalloon billoon = pool.CreateObject<Telerik.WinForms.Documents.UI.Annotations.CommentBalloon>(Telerik.WinForms.Documents.UI.ObjectPool.PoolId.GeneralPool);
                billoon.Comment = commentRangeEnd.Comment;
                // The context is the target of all three handlers. It is stored in Tag so that
                // ElementRemovingFromUI can find the same delegates to unsubscribe.
                BalloonFocusContext context = new BalloonFocusContext(pagePresenter, billoon);
                // Reset here so that UpdateUIElement can auto-focus this balloon when its comment
                // is the selected one.
                billoon.HasReceivedFocus = false;
                billoon.GotFocus += context.Balloon_GotFocus;
                billoon.LostFocus += context.Balloon_LostFocus;

                billoon.Comment.Body.PresentationChanged += context.Comment_PresentationChanged;               

                billoon.Tag = context;

                // Binds the balloon's IsReadOnly to the owner's IsReadOnly property, so comment
                // editing follows the editor's read-only state.
                Binding binding = new Binding("IsReadOnly");
                binding.Source = pagePresenter.Owner;
                billoon.SetBinding(Telerik.WinForms.Documents.UI.Annotations.CommentBalloon.IsReadOnlyProperty, binding);

                yield return billoon;
            }
        }

        /// <summary>
        /// Reverses what CreateUIElements attached to a balloon; other elements are ignored.
        /// Without the unsubscribe, the comment body's PresentationChanged event would keep calling
        /// the context of a removed balloon. HasReceivedFocus and the read-only binding are reset
        /// even when Tag holds no context.
        /// </summary>
        public override void ElementRemovingFromUI(FrameworkElement element)
        {
            Telerik.WinForms.Documents.UI.Annotations.CommentBalloon billoon = element as Telerik.WinForms.Documents.UI.Annotations.CommentBalloon;
            if (billoon != null)
            {
                BalloonFocusContext context = billoon.Tag as BalloonFocusContext;
                if (context != null)
                {
                    billoon.GotFocus -= context.Balloon_GotFocus;
                    billoon.LostFocus -= context.Balloon_LostFocus;
                    billoon.Comment.Body.PresentationChanged -= context.Comment_PresentationChanged;              

                    billoon.Tag = null;
                }
                billoon.HasReceivedFocus = false;
                billoon.ClearValue(Telerik.WinForms.Documents.UI.Annotations.CommentBalloon.IsReadOnlyProperty);
            }
        }

        /// <summary>
        /// The connector starts red at Z-index 5. UpdateUIElement replaces the stroke with the
        /// comment's border brush and sets the thickness and dashes.
        /// </summary>
        Polyline CreateBaloonConnectionUI()
        {
            Polyline result = new Polyline();
            Canvas.SetZIndex(result, 5);
            result.Stroke = new SolidBrush(Colors.Red);
            result.Tag = CONNECTION_MARKER;
            return result;
        }

        /// <summary>
        /// Shapes an element without placing it; ArrangeUIElement sets its canvas position. Brushes
        /// come from the comment settings read from the owner presenter. Non-balloon elements are
        /// redrawn as either the connector or the bracket, while the balloon gets its colors, its
        /// size and possibly focus.
        /// </summary>
        public override void UpdateUIElement(Telerik.WinForms.Documents.UI.IUILayerContainer pagePresenter, CommentsPaneLayout layout, FrameworkElement element, AnnotationMarkerLayoutBox annotationMarkerBox, Telerik.WinForms.Documents.Layout.SectionLayoutBox sectionBox, PointF viewOffset)
        {
            var associatedAnnotationMarker = (CommentRangeEnd)annotationMarkerBox.AssociatedAnnotationMarker;
            var borderContext = associatedAnnotationMarker.Comment.InitializeCommentSettingsFromPresenter(pagePresenter.Owner);

            if (!(element is Telerik.WinForms.Documents.UI.Annotations.CommentBalloon)) // update the connection UI
            {

                Polyline connectionPolyline = element as Polyline;

                InlineLayoutBox associatedInline = annotationMarkerBox;
                // The bracket and the connector are anchored to the layout box just before the
                // marker, not to the marker itself.
                associatedInline = (InlineLayoutBox)annotationMarkerBox.GetPreviousSiblingForDocumentElement();
                Rect visualBounds = associatedInline.ControlBoundingRectangle.ToRect();

                connectionPolyline.Stroke = borderContext.BorderBrush;

                string tag = connectionPolyline.Tag as string;
                if (tag == CONNECTION_MARKER)
                {
                    Rect boxRectangle;
                    if(!GetBoxRectangle(sectionBox, layout, annotationMarkerBox, viewOffset, out boxRectangle))
                    {
                        return;
                    }

                    // This is the same origin ArrangeUIElement uses for the connector, so the
                    // points below are relative to it. The origin sits 2 px below the bottom and 2
                    // px left of the right edge of the preceding box, in view coordinates. xStart
                    // holds a vertical value and xEnd a horizontal one.
                    double xStart = visualBounds.Bottom - viewOffset.Y + 2;
                    double xEnd = visualBounds.Right - viewOffset.X - 2;

                    connectionPolyline.Points.Clear();

                    // The selected comment's connector is drawn solid at 2 px; every other
                    // connector is dashed 3-on-3 at 1 px.
                    if(associatedAnnotationMarker.Comment == pagePresenter.Owner.SelectedComment)
                    {
                        connectionPolyline.StrokeThickness = 2;
                        connectionPolyline.StrokeDashArray = null;
                    }
                    else
                    {
                        connectionPolyline.StrokeThickness = 1;
                        connectionPolyline.StrokeDashArray = new DoubleCollection() { 3, 3 };
                    }

                    // Three points: the origin, a horizontal run to 30 px
                    // (COMMENT_BALLOON_LEFT_MARGIN) left of the balloon, then a slant to the
                    // balloon's left edge 8 px below its top. Example: a preceding box with right
                    // 100 and bottom 50, zero offset, and a balloon at left 630 and top 40 give
                    // origin (98, 52), p2 (502, 0) and p3 (532, -4).
                    Point p1 = new Point();
                    Point p2 = new Point(boxRectangle.Left - CommentsPaneLayout.COMMENT_BALLOON_LEFT_MARGIN - xEnd, 0);
                    Point p3 = new Point(boxRectangle.Left - xEnd, boxRectangle.Top + 8 - xStart);
                    
                    connectionPolyline.Points.Add(p1);
                    connectionPolyline.Points.Add(p2);
                    connectionPolyline.Points.Add(p3);
                    

                    return;
                }


                // Bracket beside the commented text's line. With a line height of 20 the points
                // are (0,0), (2,2), (2,18) and (0,20): a vertical stroke whose ends bend back 2 px
                // to the left.
                Point start = new Point(2, 2);
                Point end = new Point(start.X, start.Y + associatedInline.LineInfo.Height - 4);

                connectionPolyline.Points.Clear();
                connectionPolyline.Points.Add(new Point(start.X - 2, start.Y - 2));
                connectionPolyline.Points.Add(start);
                connectionPolyline.Points.Add(end);
                connectionPolyline.Points.Add(new Point(end.X - 2, end.Y + 2));


                return;
            }

            // Without a balloon rectangle the layout has no element for this marker, so the
            // balloon keeps its previous look and size.
            Rect ballonBoxRectangle;
            if (!GetBoxRectangle(sectionBox, layout, annotationMarkerBox, viewOffset, out ballonBoxRectangle))
            {
                return;
            }

            Telerik.WinForms.Documents.UI.Annotations.CommentBalloon balloon = (Telerik.WinForms.Documents.UI.Annotations.CommentBalloon)element;

            // Focuses the selected comment's balloon. The HasReceivedFocus check stops later
            // layout passes from focusing it again while that flag is set.
            if (associatedAnnotationMarker.Comment == pagePresenter.Owner.SelectedComment && !balloon.IsKeyboardFocusWithin() && !balloon.HasReceivedFocus)
            {
                balloon.FocusComment();
            }

            balloon.Background = borderContext.BackgroundBrush;
            balloon.BorderBrush = borderContext.BorderBrush;
            element.Width = ballonBoxRectangle.Width;
            element.Height = ballonBoxRectangle.Height;
        }

        /// <summary>
        /// Positions elements in canvas coordinates, with the view offset subtracted. The connector
        /// goes to the same origin UpdateUIElement computed its points from. The bracket goes to
        /// the top of the line holding the preceding box, 2 px left of that box's right edge. The
        /// balloon goes to the rectangle from GetBoxRectangle.
        /// </summary>
        public override void ArrangeUIElement(Telerik.WinForms.Documents.UI.IUILayerContainer pagePresenter, CommentsPaneLayout layout, FrameworkElement element, AnnotationMarkerLayoutBox annotationMarkerBox, Telerik.WinForms.Documents.Layout.SectionLayoutBox sectionBox, PointF viewOffset)
        {
            if (!(element is Telerik.WinForms.Documents.UI.Annotations.CommentBalloon)) // update the connection UI
            {
                Polyline connectionPolyline = element as Polyline;

                InlineLayoutBox associatedInline = annotationMarkerBox;
                associatedInline = (InlineLayoutBox)annotationMarkerBox.GetPreviousSiblingForDocumentElement();
                Rect visualBounds = associatedInline.ControlBoundingRectangle.ToRect();

                string tag = connectionPolyline.Tag as string;
                if (tag == CONNECTION_MARKER)
                {
                    Rect boxRectangle;
                    if(!GetBoxRectangle(sectionBox, layout, annotationMarkerBox, viewOffset, out boxRectangle))
                    {
                        return;
                    }

                    double y = visualBounds.Bottom - viewOffset.Y + 2;
                    double x = visualBounds.Right - viewOffset.X - 2;

                    Canvas.SetTop(element, y);
                    Canvas.SetLeft(element, x);
                    return;
                }

                float lineY = DocumentPositionLocationHelper.GetLineY(associatedInline);
                Canvas.SetTop(element, lineY - viewOffset.Y);
                Canvas.SetLeft(element, visualBounds.Right - viewOffset.X - 2);
                return;

            }


            Rect ballonBoxRectangle;
			if (!GetBoxRectangle(sectionBox, layout, annotationMarkerBox, viewOffset, out ballonBoxRectangle))
            {
                return;
            }
			
            Canvas.SetTop(element, ballonBoxRectangle.Top);
            Canvas.SetLeft(element, ballonBoxRectangle.Left);
        }

        /// <summary>
        /// Computes the balloon rectangle for a marker from its CommentsPaneLayout entry, and
        /// returns false with Rect.Empty when there is no entry. Left is the section's right edge,
        /// minus the view offset, minus the right page margin (in Paged mode only), plus 30 px. For
        /// example, section right 816, page margin 96 and zero offset give 750. Top is the section
        /// top plus the element's DesiredY, minus the vertical offset.
        /// </summary>
        private static bool GetBoxRectangle(Telerik.WinForms.Documents.Layout.SectionLayoutBox sectionBox, CommentsPaneLayout layout, AnnotationMarkerLayoutBox box, PointF viewOffset, out Rect boxRectangle)
        {
            double margin = 0;

            boxRectangle = Rect.Empty;

            DocumentLayoutMode mode = sectionBox.AssociatedSection.GetRootDocument().LayoutMode;
            if (mode == DocumentLayoutMode.Paged)
            {
                Padding pageMargin = sectionBox.AssociatedSection.PageMargin;
                margin = pageMargin.Right;
            }

            var element = layout.CommentLayoutElements[box];

            if (element == null)
            {
                return false;
            }

            boxRectangle = new Rect(sectionBox.ControlBoundingRectangle.Right - viewOffset.X - margin + CommentsPaneLayout.COMMENT_BALLOON_LEFT_MARGIN,
                                                                sectionBox.ControlBoundingRectangle.Top + element.DesiredY - viewOffset.Y,
                                                                element.DesiredSize.Width,
                                                                element.DesiredSize.Height);
            return true;
        }

        /// <summary>
        /// Reports visible elements for every marker, whatever the viewport or offset.
        /// </summary>
        public override bool HasVisibleElements(Telerik.WinForms.Documents.UI.Annotations.CommentsPaneLayout layout, AnnotationMarkerLayoutBox annotationMarkerBox, Telerik.WinForms.Documents.Layout.SectionLayoutBox sectionBox, RectangleF viewPort, PointF viewOffset)
        {
            return true;
        }

        /// <summary>
        /// Handler target for one balloon, holding its presenter and balloon. The focus and
        /// presentation handlers reach the owner through it and can be removed by reference.
        /// </summary>
        class BalloonFocusContext
        {
            private Telerik.WinForms.Documents.UI.IUILayerContainer pagePresenter;
            private Telerik.WinForms.Documents.UI.Annotations.CommentBalloon balloon;

            public BalloonFocusContext(Telerik.WinForms.Documents.UI.IUILayerContainer pagePresenter, Telerik.WinForms.Documents.UI.Annotations.CommentBalloon balloon)
            {
                this.pagePresenter = pagePresenter;
                this.balloon = balloon;
            }

            /// <summary>
            /// On focus, this comment becomes the owner's selected comment. When the balloon has a
            /// rich text box, that box also becomes the active editor. The layout is then
            /// refreshed, so the connector is redrawn in its selected style.
            /// </summary>
            public void Balloon_GotFocus(object sender, EventArgs e)
            {
                Telerik.WinForms.Documents.UI.IDocumentEditorPresenterContainer presenter = this.pagePresenter.Owner;

                presenter.SelectedComment = balloon.Comment;
                
                this.balloon.HasReceivedFocus = true;

                if (this.balloon.CommentRichTextBox != null)
                {
                    presenter.SetActiveDocumentEditor(this.balloon.CommentRichTextBox, Telerik.WinForms.Documents.UI.DocumentEditorType.Comment);
                }

                presenter.UpdateEditorLayout();
            }

            /// <summary>
            /// Acts only if this balloon's comment is still the selected one and the owner is a
            /// UIElement. It then clears the comment body's selection, clears the selected comment
            /// and returns editing to the main document.
            /// </summary>
            public void Balloon_LostFocus(object sender, EventArgs e)
            {
                this.balloon.HasReceivedFocus = false;
                Telerik.WinForms.Documents.UI.IDocumentEditorPresenterContainer presenter = this.pagePresenter.Owner;

                UIElement element = presenter as UIElement;

                if (presenter.SelectedComment == this.balloon.Comment && element != null)
                {
                    presenter.SelectedComment.Body.Selection.Clear();
                    presenter.SelectedComment = null;
                    presenter.SetActiveDocumentEditor(null, Telerik.WinForms.Documents.UI.DocumentEditorType.MainDocument);
                    presenter.UpdateEditorLayout();
                }                
            }

            /// <summary>
            /// Runs an empty Begin/End structure change on the main document, passing true to
            /// EndStructureChange. This reports presentation changes in the comment body through
            /// the owning document.
            /// </summary>
            public void Comment_PresentationChanged(object sender, EventArgs e)
            {
                this.pagePresenter.Owner.Document.BeginStructureChange();
                this.pagePresenter.Owner.Document.EndStructureChange(true);

            }
        }
    }
}
