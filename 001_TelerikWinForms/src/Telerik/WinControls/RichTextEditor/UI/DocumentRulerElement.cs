/*
 * Draws a horizontal ruler and, in paged layout, a vertical ruler around a rich text editor page.
 * It lets the user drag page margins, table column and row separators, paragraph indents and tab
 * stops. Geometry comes from an IDocumentRulerController: page rectangle, scale factor,
 * separators, indents and tab stops. These are placed on canvases in scaled coordinates, and a
 * finished drag is converted back to document units and written to the controller. Nothing is
 * built until OnApplyTemplate has created the visual tree and a Controller is set. Shared state
 * (page, scaleFactor, the thumb-to-info mappings, the sorted separator lists and the active
 * separators) must be refreshed in order: page and scale first, then separator thumbs, then
 * indents, then tab stops and markers. Each drag follows the same cycle: DragStarted records
 * startPosition, DragDelta snaps and validates each move, and DragCompleted commits the change or
 * reloads the controller's values.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls;
using Telerik.WinControls.Data;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.RichTextEditor;
using Orientation = System.Windows.Forms.Orientation;
using System.Windows.Forms;
using Telerik.WinControls.RichTextEditor;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Ruler element hosting two canvases, one per ruler, plus a tab-type selector box and a dashed
    /// mark line that follows the thumb being dragged. Separator thumbs, tab stop thumbs, markers
    /// and background rectangles are taken from an ObjectPool and returned to it whenever a canvas
    /// is cleared. The four indent thumbs are created once and moved between rebuilds.
    /// </summary>
    public class DocumentRulerElement: ContentControl
    {
        #region Nested Classes

        /// <summary>
        /// Registers the four RadProperties. MeasurementUnit defaults to Inch and refreshes the
        /// snap step and markers when it changes. Controller re-subscribes to controller events and
        /// rebuilds the thumbs. MarkersBrush defaults to one solid black brush, created here and
        /// shared as the default by all instances; changing it recreates the tick markers.
        /// </summary>
        static DocumentRulerElement()
        {
            MeasurementUnitProperty = RadProperty.Register("MeasurementUnit", typeof(UnitTypes), typeof(DocumentRulerElement),
                new RadPropertyMetadata(UnitTypes.Inch, new PropertyChangedCallback(DocumentRulerElement.OnMeasurementUnitChanged)));

            IsReadOnlyProperty = RadProperty.Register("IsReadOnly", typeof(bool), typeof(DocumentRulerElement),
                new RadPropertyMetadata(false));

            ControllerProperty = RadProperty.Register("Controller", typeof(IDocumentRulerController), typeof(DocumentRulerElement),
            new RadPropertyMetadata(null, new PropertyChangedCallback(OnControllerChanged)));

            MarkersBrushProperty = RadProperty.Register("MarkersBrush", typeof(System.Drawing.Brush), typeof(DocumentRulerElement),
            new RadPropertyMetadata(new System.Drawing.SolidBrush((System.Drawing.Color)Colors.Black), new PropertyChangedCallback(OnMarkersBrushChanged)));
        }

        #endregion

        #region Fields

        private RadRichTextBox richTextBox;

        /// <summary>
        /// Size in DIPs given to every number label on both rulers; CreateNumberMarker offsets the
        /// label by half this width so the text centres on its tick.
        /// </summary>
        private static readonly double NumberMarkerHeight = 12.0;
        private static readonly double NumberMarkerWidth = 20.0;
        /// <summary>
        /// Height of the strip drawn on the vertical ruler at each interior table row separator;
        /// the strip starts at the separator's top rather than being centred on it.
        /// </summary>
        private static readonly double TableRowThumbBackgroundHeight = 10.0;
        /// <summary>
        /// Smallest canvas distance allowed between the padding edges of two neighbouring table
        /// column separators during a leftward drag, compared in scaled pixels.
        /// </summary>
        private static readonly double MinTableColumnSeparatorMargin = 20.0;
        /// <summary>
        /// Smallest canvas distance kept between vertical separators while dragging, for example
        /// between the top and bottom margins.
        /// </summary>
        private static readonly double MinVerticalMargin = 20.0;

        private FrameworkElement horizontalRulerContainer;
        private Canvas horizontalCanvas;
        private Canvas horizontalThumbsContainer;
        private Canvas horizontalMarkersContainer;
        private Canvas horizontalThumbBackgroundsContainer;

        private Canvas tabStopMarkersContainer;

        /// <summary>
        /// Horizontal separator thumbs ordered by SeparatorType value and then by left position.
        /// Drag validation uses the list index to find a thumb's neighbours, and cascading moves
        /// shift every thumb after the dragged one. It is rebuilt only in
        /// CreateHorizontalSeparatorThumbs.
        /// </summary>
        internal List<Thumb> sortedHorizontalSeparators;
        /// <summary>
        /// Links each horizontal separator thumb to the SeparatorInfo it came from, so a drag
        /// result can be written back to the same info object and the controller. Cleared together
        /// with the thumbs in ClearHorizontalThumbs.
        /// </summary>
        private Dictionary<Thumb, SeparatorInfo> horizontalMapping;
        /// <summary>
        /// Links each tab stop thumb to its TabStopInfo. A tab stop created by a click is added
        /// here before it exists in the controller.
        /// </summary>
        private Dictionary<RulerThumb, TabStopInfo> tabStopMapping;

        /// <summary>
        /// The separators bounding the paragraph being edited, found from the controller's
        /// GetIndents result. Indents, tab stops, default tab ticks and the paragraph width are all
        /// measured from them, and ChangeLeft drags the indent thumbs along when one of them moves.
        /// </summary>
        private Thumb leftActiveSeparator;
        private Thumb rightActiveSeparator;

        /// <summary>
        /// Indent thumbs created in OnApplyTemplate and kept for the element's lifetime.
        /// ClearHorizontalThumbs removes them from the canvas before releasing the other children,
        /// so they never enter the pool.
        /// </summary>
        internal RulerThumb firstLineIndentThumb;
        internal RulerThumb hangingIndentThumb;
        internal RulerThumb rightIndentThumb;
        internal RulerThumb leftIndentThumb;

        /// <summary>
        /// Half-transparent copies shown at a thumb's starting place during a drag and removed by
        /// HideIndentMarker when the drag ends.
        /// </summary>
        private RulerThumb firstLineIndentMarker;
        private RulerThumb indentMarker;
        private RulerThumb leftIndentMarker;
        private RulerThumb tabStopMarker;

        /// <summary>
        /// Set when a drag starts and cleared when a drag is cancelled.
        /// </summary>
        private RulerThumb rulerThumbDragged;
        private Thumb thumbDragged;

        /// <summary>
        /// Grey strips outside the margins and the white strip over the printable area, sized by
        /// UpdateHorizontalPageMargins.
        /// </summary>
        private Rectangle leftMarginBackground;
        private Rectangle pageHorizontalBackground;
        private Rectangle rightMarginBackground;

        /// <summary>
        /// Square at the ruler corner; clicking it cycles thumbTypeSelector, which decides what a
        /// click on the ruler creates or drags.
        /// </summary>
        private Rectangle changeTabStop;
        private RulerThumb thumbTypeSelector;

        private FrameworkElement verticalRulerContainer;
        private Canvas verticalCanvas;
        private Canvas verticalThumbsContainer;
        private Canvas verticalMarkersContainer;
        private Canvas verticalThumbBackgroundsContainer;

        internal List<Thumb> sortedVerticalSeparators;
        private Dictionary<Thumb, SeparatorInfo> verticalMapping;

        private Rectangle topMarginBackground;
        private Rectangle pageVerticalBackground;
        private Rectangle bottomMarginBackground;

        /// <summary>
        /// acumulatedDelta sums the raw drag deltas since DragStarted, so snapping works from the
        /// pointer's total travel rather than from the thumb's snapped position. deltaThreshold is
        /// one marker increment in unscaled DIPs and is the snapping step.
        /// </summary>
        private double acumulatedDelta;
        private double deltaThreshold;

        /// <summary>
        /// Indents in document units, before scaling. They are loaded from the controller and then
        /// updated from thumb positions by GetIndent when an indent drag completes.
        /// </summary>
        private double firstLineIndent;
        private double hangingIndent;
        private double rightIndent;
        /// <summary>
        /// flowDirection is the ruler's own layout direction; textFlowDirection is the current
        /// paragraph's. When they differ, indents and tab stops are measured leftwards from
        /// leftActiveSeparator instead of rightwards.
        /// </summary>
        private Telerik.WinControls.RichTextEditor.UI.FlowDirection flowDirection;
        private Telerik.WinControls.RichTextEditor.UI.FlowDirection textFlowDirection;

        /// <summary>
        /// page holds the unscaled page rectangle from the controller and scaleFactor the zoom.
        /// Canvas positions are document units multiplied by scaleFactor. A page width or height of
        /// zero or less makes most update methods return without doing anything.
        /// </summary>
        private Rect page;
        private Size scaleFactor;

        /// <summary>
        /// Becomes true only at the end of OnApplyTemplate. Building methods check it because the
        /// canvases and containers are null before then.
        /// </summary>
        private bool hasAppliedTemplate;
        /// <summary>
        /// Supplies and takes back Thumbs, RulerThumbs, Rectangles and TextBlocks. ClearChildren
        /// releases a canvas's children to it, and CreateObject hands them out again, possibly with
        /// properties left over from earlier use.
        /// </summary>
        private ObjectPool elementPool;

        private Line markLine;
        /// <summary>
        /// Pointer position relative to horizontalThumbsContainer, refreshed on every mouse move.
        /// It is used to decide whether a dragged tab stop has left the ruler and should be
        /// removed.
        /// </summary>
        private Point mousePosition;

        private bool createHorizontalRuler;
        private bool createVerticalRuler;

        /// <summary>
        /// Non-null from the click that creates a new tab stop until that drag completes. While it
        /// is set, completing the drag adds the tab stop to the controller instead of moving one,
        /// and removing it skips the controller.
        /// </summary>
        private TabStopInfo createdTabStop;

        /// <summary>
        /// Canvas coordinate of the dragged thumb when the drag began; snapping measures from here.
        /// </summary>
        private double startPosition;

        private RulerThumbType defaultRulerThumbType;

        public static readonly RadProperty MeasurementUnitProperty;
        public static readonly RadProperty IsReadOnlyProperty;
        public static readonly RadProperty ControllerProperty;
        public static readonly RadProperty MarkersBrushProperty;

        /// <summary>
        /// Rich text box the ruler serves. Assigning a different instance re-wires events, the
        /// read-only binding and the controller; assigning the same instance does nothing.
        /// </summary>
        public RadRichTextBox AssociatedRichTextBox
        {
            get
            {
                return this.richTextBox;
            }
            set
            {
                if (value != this.richTextBox)
                {
                    RadRichTextBox oldValue = this.richTextBox;
                    this.richTextBox = value;
                    this.OnAssociatedRichTextBoxChanged(oldValue, value);
                }
            }
        }

        /// <summary>
        /// Moves the layout-mode subscription from the old box to the new one and unbinds
        /// IsReadOnly from the old box. When the new value is null it stops there, leaving the
        /// current Controller in place. Otherwise it binds IsReadOnly two ways to the box, creates
        /// a RadRichTextBoxRulerController whose assignment rebuilds the thumbs, and picks which
        /// rulers to show. A box with no parent is made this element's Content.
        /// </summary>
        protected virtual void OnAssociatedRichTextBoxChanged(RadRichTextBox oldRichTextBox, RadRichTextBox newRichTextBox)
        {
            this.DeattachEvents(oldRichTextBox);
            this.AttachEvents(newRichTextBox);

            if (oldRichTextBox != null)
            {
                this.UnbindProperty(IsReadOnlyProperty);
            }

            if (this.richTextBox == null)
            {
                return;
            }

            this.BindProperty(IsReadOnlyProperty, richTextBox, RadRichTextBox.IsReadOnlyProperty, PropertyBindingOptions.TwoWay);

            this.Controller = new RadRichTextBoxRulerController(this.richTextBox);

            this.SetRulers(this.richTextBox);
            if (this.richTextBox.Parent == null)
            {
                this.Content = this.richTextBox;
            }
        }

        /// <summary>
        /// Null-safe so OnAssociatedRichTextBoxChanged can pass the first or last value without
        /// checks; DeattachEvents below mirrors it.
        /// </summary>
        private void AttachEvents(RadRichTextBox rtb)
        {
            if (rtb == null)
            {
                return;
            }

            rtb.DocumentLayoutModeChanged += this.Rtb_DocumentLayoutModeChanged;
        }
        private void DeattachEvents(RadRichTextBox rtb)
        {
            if (rtb == null)
            {
                return;
            }

            rtb.DocumentLayoutModeChanged -= this.Rtb_DocumentLayoutModeChanged;
        }

        /// <summary>
        /// Paged layout shows both rulers; any other layout mode shows only the horizontal one. A
        /// box without a document leaves the current choice unchanged. The property setters react
        /// only to real changes, so repeated calls with the same mode do no work.
        /// </summary>
        private void SetRulers(RadRichTextBox richTextBox)
        {
            if (richTextBox.Document == null)
            {
                return;
            }

            if (richTextBox.Document.LayoutMode == DocumentLayoutMode.Paged)
            {
                this.CreateHorizontalRuler = true;
                this.CreateVerticalRuler = true;
            }
            else
            {
                this.CreateHorizontalRuler = true;
                this.CreateVerticalRuler = false;
            }
        }

        private void Rtb_DocumentLayoutModeChanged(object sender, EventArgs e)
        {
            this.SetRulers((RadRichTextBox)sender);
        }

        /// <summary>
        /// The ruler sizes are written to fields rather than through their properties, because the
        /// property setters touch containers that exist only after OnApplyTemplate.
        /// </summary>
        public DocumentRulerElement()
        {
            this.horizontalRulerHeight = 24;
            this.verticalRulerWidth = 24;
            this.markersContainerThickness = 14;

            this.horizontalMapping = new Dictionary<Thumb, SeparatorInfo>();
            this.verticalMapping = new Dictionary<Thumb, SeparatorInfo>();
            this.tabStopMapping = new Dictionary<RulerThumb, TabStopInfo>();

            this.elementPool = new ObjectPool();

            // Computes the snap step for the registered default unit. If the next assignment
            // switches to centimetres, the MeasurementUnit callback recomputes it; its UI refresh
            // returns early because page is still empty.
            double horizontalIncrement = MarkersGenerationInfos.GetMarkersGenerationInfo(this.MeasurementUnit).Increment;
            this.deltaThreshold = Unit.UnitToDip(horizontalIncrement, MeasurementUnit);

            this.createHorizontalRuler = true;
            this.createVerticalRuler = true;

            // Picks centimetres for metric regions and inches otherwise, from the current region
            // at construction time.
            this.MeasurementUnit = System.Globalization.RegionInfo.CurrentRegion.IsMetric ? UnitTypes.Cm : UnitTypes.Inch;
            this.DefaultRulerThumbType = RulerThumbType.LeftIndent;
        }

        #endregion

        #region Properties

        private int horizontalRulerHeight;
        private int verticalRulerWidth;
        private int markersContainerThickness;

        /// <summary>
        /// Besides resizing the container, the stored height positions the vertical mark line in
        /// UpdateMarkLine. The setter then rebuilds or repositions the horizontal thumbs.
        /// </summary>
        public int HorizontalRulerHeight
        {
            get
            {
                return this.horizontalRulerHeight;
            }
            set
            {
                if (this.horizontalRulerHeight != value)
                {
                    this.horizontalRulerHeight = value;

                    this.horizontalRulerContainer.Height = value;
                    this.UpdateHorizontalRulerContainerSizeAndPosition();
                }
            }
        }

        /// <summary>
        /// The stored width is also added to the mark line's X position in UpdateMarkLine.
        /// </summary>
        public int VerticalRulerWidth
        {
            get
            {
                return this.verticalRulerWidth;
            }
            set
            {
                if (this.verticalRulerWidth != value)
                {
                    this.verticalRulerWidth = value;

                    this.verticalRulerContainer.Width = value;
                }
            }
        }

        /// <summary>
        /// The thickness is the height of the horizontal margin strips, the width of the vertical
        /// ones, the size of the tab-type box, and the top offset of the default tab tick canvas,
        /// which therefore sits just below the margin strip.
        /// </summary>
        public int MarkersContainerThickness
        {
            get
            {
                return this.markersContainerThickness;
            }
            set
            {
                if (this.markersContainerThickness != value)
                {
                    this.markersContainerThickness = value;

                    this.tabStopMarkersContainer.Margin = new System.Windows.Forms.Padding(0, this.markersContainerThickness, 0, 0);

                    this.leftMarginBackground.Height = this.markersContainerThickness;
                    this.rightMarginBackground.Height = this.markersContainerThickness;
                    this.pageHorizontalBackground.Height = this.markersContainerThickness;

                    this.topMarginBackground.Width = this.markersContainerThickness;
                    this.bottomMarginBackground.Width = this.markersContainerThickness;
                    this.pageVerticalBackground.Width = this.markersContainerThickness;

                    this.changeTabStop.Width = this.markersContainerThickness;
                    this.changeTabStop.Height = this.markersContainerThickness;
                }
            }
        }

        /// <summary>
        /// Whether the ruler's thumbs have been built for a non-empty page. The container update
        /// methods use this to choose between a full rebuild and a reposition.
        /// </summary>
        private bool IsVerticalRulerVisible { get; set; }

        private bool IsHorizontalRulerVisible { get; set; }

        public bool CreateHorizontalRuler
        {
            get
            {
                return this.createHorizontalRuler;
            }
            set
            {
                if (this.createHorizontalRuler != value)
                {
                    this.createHorizontalRuler = value;
                    this.OnCreateHorizontalRulerChanged();
                }
            }
        }

        public bool CreateVerticalRuler
        {
            get
            {
                return this.createVerticalRuler;
            }
            set
            {
                if (this.createVerticalRuler != value)
                {
                    this.createVerticalRuler = value;
                    this.OnCreateVerticalRulerChanged();
                }
            }
        }

        /// <summary>
        /// Initial type of the tab-type selector. The selector reads it in OnApplyTemplate, so
        /// later assignments do not change it on screen. Indent is rejected with ArgumentException.
        /// </summary>
        public RulerThumbType DefaultRulerThumbType
        {
            get
            {
                return this.defaultRulerThumbType;
            }
            set
            {
                if (value == RulerThumbType.Indent)
                {
                    throw new ArgumentException("DefaultRulerThumbType cannot be set to RulerThumbType.Indent.", "DefaultRulerThumbType");
                }

                this.defaultRulerThumbType = value;
            }
        }

        public UnitTypes MeasurementUnit
        {
            get
            {
                return (UnitTypes)this.GetValue(DocumentRulerElement.MeasurementUnitProperty);
            }
            set
            {
                SetValue(MeasurementUnitProperty, value);
            }
        }

        /// <summary>
        /// Static property callback that forwards the new unit to the instance.
        /// </summary>
        private static void OnMeasurementUnitChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            DocumentRulerElement element = (DocumentRulerElement)o;
            element.MeasurementUnitChanged((UnitTypes)e.NewValue);
        }

        public bool IsReadOnly
        {
            get
            {
                return (bool)GetValue(DocumentRulerElement.IsReadOnlyProperty);
            }
            set
            {
                SetValue(IsReadOnlyProperty, value);
            }
        }

        /// <summary>
        /// Source of all ruler geometry. Assigning it moves event subscriptions and rebuilds both
        /// rulers through OnControllerChanged.
        /// </summary>
        public IDocumentRulerController Controller
        {
            get
            {
                return (IDocumentRulerController)GetValue(DocumentRulerElement.ControllerProperty);
            }
            set
            {
                SetValue(DocumentRulerElement.ControllerProperty, value);
            }
        }

        /// <summary>
        /// Unsubscribes from the old controller and subscribes to the new one (either may be null),
        /// then calls Initialize. Initialize does nothing until the template is applied and a
        /// controller is present.
        /// </summary>
        private static void OnControllerChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            DocumentRulerElement element = (DocumentRulerElement)o;
            IDocumentRulerController oldController = (IDocumentRulerController)e.OldValue;
            IDocumentRulerController newController = (IDocumentRulerController)e.NewValue;

            element.DeattachEvents(oldController);
            element.AttachEvents(newController);

            element.Initialize();
        }

        public System.Drawing.Brush MarkersBrush
        {
            get
            {
                return (System.Drawing.Brush)GetValue(DocumentRulerElement.MarkersBrushProperty);
            }
            set
            {
                SetValue(MarkersBrushProperty, value);
            }
        }

        /// <summary>
        /// Markers take the brush when they are created, so changing it recreates the ticks and
        /// numbers of each ruler that is currently built.
        /// </summary>
        private static void OnMarkersBrushChanged(RadObject o, RadPropertyChangedEventArgs e)
        {
            DocumentRulerElement element = (DocumentRulerElement)o;
            if (element.IsHorizontalRulerVisible)
            {
                element.ReCreateHorizontalMarkers();
            }
            if (element.IsVerticalRulerVisible)
            {
                element.ReCreateVerticalMarkers();
            }
        }

        #endregion

        /// <summary>
        /// Moves the dragged tab stop twice the ruler height down, off the visible strip, and hides
        /// the mark line. This shows that releasing the tab stop here will delete it.
        /// </summary>
        private void DeattachTabStop(RulerThumb tabStop)
        {
            SetTop(tabStop, horizontalRulerContainer.Height * 2);
            markLine.Visibility = ElementVisibility.Collapsed;
        }

        /// <summary>
        /// Returns the tab stop to the top of the strip and shows the mark line again when the
        /// pointer comes back over the ruler.
        /// </summary>
        private void AttachTabStop(RulerThumb tabStop)
        {
            SetTop(tabStop, 0);
            markLine.Visibility = ElementVisibility.Visible;
        }

        #region Core

        internal double GetLeft(UIElement thumb)
        {
            return Canvas.GetLeft(thumb);
        }

        /// <summary>
        /// Distance from the scaled page's right edge. For example, with a page 600 wide at scale
        /// 1, a thumb at 550 gives 50.
        /// </summary>
        internal double GetRight(UIElement thumb)
        {
            return GetPageWidth() - Canvas.GetLeft(thumb);
        }

        /// <summary>
        /// Converts an indent thumb's canvas position back into document units. It measures from
        /// the active separator and subtracts that separator's cell padding, reversing
        /// UpdateIndentThumbsPosition. Example, same direction: separator at 96,
        /// RightCellLeftPadding 5, scale 1.5, first-line indent 20 puts the thumb at 96 + 7.5 + 30
        /// = 133.5. Here (133.5 - 96) / 1.5 - 5 = 20. Mirrored text measures in the opposite
        /// direction with the opposite paddings.
        /// </summary>
        internal double GetIndent(UIElement indent)
        {
            double result = 0;
            if (this.textFlowDirection == this.flowDirection)
            {
                if (indent == this.hangingIndentThumb || indent == this.firstLineIndentThumb)
                {
                    result = (GetLeft(indent) - GetLeft(this.leftActiveSeparator)) / this.scaleFactor.Width - this.horizontalMapping[this.leftActiveSeparator].RightCellLeftPadding;
                }
                else
                {
                    result = (GetLeft(this.rightActiveSeparator) - GetLeft(indent)) / this.scaleFactor.Width - this.horizontalMapping[this.rightActiveSeparator].LeftCellRightPadding;
                }
            }
            else
            {
                if (indent == this.hangingIndentThumb || indent == this.firstLineIndentThumb)
                {
                    result = (GetLeft(this.leftActiveSeparator) - GetLeft(indent)) / this.scaleFactor.Width - this.horizontalMapping[this.leftActiveSeparator].LeftCellRightPadding;
                }
                else
                {
                    result = (GetLeft(indent) - GetLeft(this.rightActiveSeparator)) / this.scaleFactor.Width - this.horizontalMapping[this.rightActiveSeparator].RightCellLeftPadding;
                }
            }

            return result;
        }

        /// <summary>
        /// Turns a separator's canvas position into the offset stored in SeparatorInfo, in document
        /// units. Left margins are measured from the page's left edge, right margins from its right
        /// edge, and other separators from the previous sorted separator, or from the left edge
        /// when first. The separator's LeftMargin is then removed. Example: column at 300, previous
        /// at 180, scale 1.5 and LeftMargin 0 gives 80. This reverses the accumulation in
        /// CreateHorizontalSeparatorThumbs.
        /// </summary>
        internal double GetHorizontalOffset(Thumb thumb)
        {
            SeparatorInfo info = this.horizontalMapping[thumb];
            SeparatorType type = info.Type;

            double offset;

            switch (type)
            {
                case SeparatorType.LeftMargin:
                    offset = GetLeft(thumb);
                    break;
                case SeparatorType.RightMargin:
                    offset = GetRight(thumb);
                    break;
                default:
                    int i = this.sortedHorizontalSeparators.IndexOf(thumb);
                    if (i == 0)
                    {
                        offset = GetLeft(thumb);
                    }
                    else
                    {
                        offset = GetLeft(thumb) - GetLeft(this.sortedHorizontalSeparators[i - 1]);
                    }
                    break;
            }

            offset = offset / this.scaleFactor.Width;
            offset = offset - info.LeftMargin;

            return offset;
        }

        /// <summary>
        /// Tab stop position in document units, measured from the left active separator: rightwards
        /// normally, leftwards for mirrored text. Example: separator at 100, thumb at 160, scale 2
        /// gives 30.
        /// </summary>
        internal double GetTabStopPosition(RulerThumb thumb)
        {
            if (this.flowDirection != this.textFlowDirection)
            {
                return (GetLeft(this.leftActiveSeparator) - GetLeft(thumb)) / this.scaleFactor.Width;
            }

            return (GetLeft(thumb) - GetLeft(this.leftActiveSeparator)) / this.scaleFactor.Width;
        }

        private void SetLeft(UIElement thumb, double offset)
        {
            Canvas.SetLeft(thumb, offset);
        }

        /// <summary>
        /// Moves an element by a delta. Moving the left active separator carries the first-line,
        /// hanging and left indent thumbs with it and re-places the tab stops from their stored
        /// positions, so they keep their document distance from the separator. Moving the right
        /// active separator carries the right indent. The recursive calls stop there because indent
        /// thumbs are never active separators.
        /// </summary>
        private void ChangeLeft(UIElement thumb, double horizontalChange)
        {
            double oldOffset = GetLeft(thumb);
            SetLeft(thumb, oldOffset + horizontalChange);

            if (this.leftActiveSeparator == thumb)
            {
                ChangeLeft(this.hangingIndentThumb, horizontalChange);
                ChangeLeft(this.firstLineIndentThumb, horizontalChange);
                ChangeLeft(this.leftIndentThumb, horizontalChange);
                this.UpdateTabStopsPositions();
            }
            if (this.rightActiveSeparator == thumb)
            {
                ChangeLeft(this.rightIndentThumb, horizontalChange);
            }
        }

        /// <summary>
        /// Places an element at a distance from the page's right edge; GetRight reverses it.
        /// </summary>
        private void SetRight(UIElement ctrl, double offset)
        {
            Canvas.SetLeft(ctrl, GetPageWidth() - offset);
        }

        /// <summary>
        /// Places an indent to the left of a separator: at the separator minus its left cell's
        /// right padding, minus the scaled indent. Example: separator 500, padding 5, scale 1,
        /// indent 30 gives 465.
        /// </summary>
        private void SetIndentLeftOfTheThumb(Thumb thumb, RulerThumb indent, double indOffset)
        {
            double offset = GetLeft(thumb) - this.horizontalMapping[thumb].LeftCellRightPadding * this.scaleFactor.Width;
            SetLeft(indent, offset - indOffset);
        }

        /// <summary>
        /// Places an indent to the right of a separator: at the separator plus its right cell's
        /// left padding, plus the scaled indent. Example: separator 96, padding 5, scale 2, indent
        /// 10 gives 126.
        /// </summary>
        private void SetIndentRightOfTheThumb(Thumb thumb, RulerThumb indent, double indOffset)
        {
            double offset = GetLeft(thumb) + this.horizontalMapping[thumb].RightCellLeftPadding * this.scaleFactor.Width;
            SetLeft(indent, offset + indOffset);
        }

        /// <summary>
        /// Takes a pooled Thumb and binds its Style to a property of this element chosen by
        /// separator type. The thumb is an invisible hit area 6 wide, shifted left by 3 so it
        /// straddles the separator line; column thumbs also drop 3 from the top. Other separator
        /// types throw ArgumentException. Fixed separators are disabled. The drag handlers attached
        /// here are removed in ClearHorizontalThumbs.
        /// </summary>
        private Thumb CreateHorizontalThumb(SeparatorInfo info)
        {
            Thumb thumb = this.elementPool.CreateObject<Thumb>(ObjectPool.PoolId.GeneralPool);

            Binding thumbStyleBinding = new Binding();

            switch (info.Type)
            {
                case SeparatorType.LeftMargin:
                case SeparatorType.RightMargin:
                    thumbStyleBinding.Path = new PropertyPath("HorizontalThumbStyle");
                    thumb.Cursor = System.Windows.Forms.Cursors.SizeWE;
                    thumb.Margin = new System.Windows.Forms.Padding(-3, 0, 0, 0);
                    thumb.ThumbSize = new System.Drawing.SizeF(6, 14);
                    thumb.Opacity = 0;
                    break;
                case SeparatorType.TableColumn:
                    thumbStyleBinding.Path = new PropertyPath("TableColumnThumbStyle");
                    thumb.Cursor = System.Windows.Forms.Cursors.SizeWE;
                    thumb.Margin = new System.Windows.Forms.Padding(-3, 3, 0, 0);
                    thumb.ThumbSize = new System.Drawing.SizeF(6, 14);
                    thumb.Opacity = 0;
                    break;
                default:
                    throw new ArgumentException("Unsupported horizontal separator type.");
            }
            thumbStyleBinding.Source = this;
            thumb.SetBinding(RadElement.StyleProperty, thumbStyleBinding);

            thumb.DragStarted += new EventHandler<DragStartedEventArgs>(this.HorizontalThumb_DragStarted);
            thumb.DragDelta += new EventHandler<DragDeltaEventArgs>(this.HorizontalThumb_DragDelta);
            thumb.DragCompleted += new EventHandler<DragCompletedEventArgs>(this.HorizontalSeparator_DragCompleted);

            if (info.IsFixed)
            {
                thumb.Enabled = false;
            }
            else
            {
                SetHitTestVisibleBinding(thumb);
            }

            return thumb;
        }

        /// <summary>
        /// Takes a pooled RulerThumb for a tab stop and sets its glyph type from the tab type.
        /// RenderTransform is reset first because a reused thumb may still carry a shift from a
        /// previous use. Left tab stops are shifted 3 right and right tab stops 3 left, and the
        /// z-index keeps the thumb above lower siblings.
        /// </summary>
        private RulerThumb CreateTabStop(TabStopInfo info)
        {
            RulerThumb thumb = this.elementPool.CreateObject<RulerThumb>(ObjectPool.PoolId.GeneralPool);

            thumb.RulerThumbType = GetRulerThumbTypeFromTabStopType(info.Type);

            thumb.DragStarted += new EventHandler<DragStartedEventArgs>(this.TabStopThumb_DragStarted);
            thumb.DragDelta += new EventHandler<DragDeltaEventArgs>(this.TabStopThumb_DragDelta);
            thumb.DragCompleted += new EventHandler<DragCompletedEventArgs>(this.TabStopThumb_DragCompleted);

            thumb.RenderTransform = null;
            thumb.Margin = new System.Windows.Forms.Padding(-4, 6, 0, 0);

            if (info.Type == TabStopType.Left)
            {
                thumb.RenderTransform = new TranslateTransform()
                {
                    X = 3
                };
            }

            if (info.Type == TabStopType.Right)
            {
                thumb.RenderTransform = new TranslateTransform()
                {
                    X = -3
                };
            }

            Canvas.SetZIndex(thumb, 20);
            return thumb;
        }

        /// <summary>
        /// Removes the four indent thumbs first so that ClearChildren does not release them into
        /// the pool. It then releases separators, tab stops and backgrounds to the pool and
        /// detaches their drag handlers. Pooled thumbs get their left reset to 0 before reuse. The
        /// mappings are emptied; sortedHorizontalSeparators keeps its old entries until the next
        /// rebuild.
        /// </summary>
        private void ClearHorizontalThumbs()
        {
            if (!this.hasAppliedTemplate)
            {
                return;
            }

            this.horizontalThumbsContainer.Children.Remove(this.firstLineIndentThumb);
            this.horizontalThumbsContainer.Children.Remove(this.rightIndentThumb);
            this.horizontalThumbsContainer.Children.Remove(this.hangingIndentThumb);
            this.horizontalThumbsContainer.Children.Remove(this.leftIndentThumb);

            this.leftActiveSeparator = null;
            this.rightActiveSeparator = null;

            ClearChildren(horizontalThumbsContainer);
            ClearChildren(horizontalThumbBackgroundsContainer);

            foreach (Thumb thumb in this.horizontalMapping.Keys)
            {
                thumb.DragStarted -= new EventHandler<DragStartedEventArgs>(this.HorizontalThumb_DragStarted);
                thumb.DragDelta -= new EventHandler<DragDeltaEventArgs>(this.HorizontalThumb_DragDelta);
                thumb.DragCompleted -= new EventHandler<DragCompletedEventArgs>(this.HorizontalSeparator_DragCompleted);

                SetLeft(thumb, 0);
            }

            foreach (RulerThumb thumb in this.tabStopMapping.Keys)
            {
                thumb.DragStarted -= new EventHandler<DragStartedEventArgs>(this.TabStopThumb_DragStarted);
                thumb.DragDelta -= new EventHandler<DragDeltaEventArgs>(this.TabStopThumb_DragDelta);
                thumb.DragCompleted -= new EventHandler<DragCompletedEventArgs>(this.TabStopThumb_DragCompleted);

                SetLeft(thumb, 0);
            }

            this.tabStopMapping.Clear();

            this.horizontalMapping.Clear();
        }

        /// <summary>
        /// Full rebuild of the horizontal ruler. It needs the template, a controller and
        /// CreateHorizontalRuler, and returns without clearing anything if the page has no width.
        /// Each separator's LeftMargin and Offset are added to a running total that gives its left.
        /// Example at scale 1 with page width 816: left margin offset 96 goes to 96, a column
        /// offset 200 goes to 296, and a right margin offset 96 goes to 816 - 96 = 720. The indent
        /// load must follow sorting, and tab stops need the active separator it finds.
        /// </summary>
        private void CreateHorizontalSeparatorThumbs()
        {
            if (!this.hasAppliedTemplate || this.Controller == null || !this.CreateHorizontalRuler)
            {
                return;
            }

            this.page = this.Controller.GetPageSizeAndPosition();
            if (this.page.Width <= 0)
            {
                return;
            }

            ClearHorizontalThumbs();

            this.horizontalRulerContainer.Width = GetPageWidth();

            // A change of flow direction mirrors the container's children through RightToLeft and
            // re-places the container at page.X.
            FlowDirection newFlowDirection = this.Controller.GetFlowDirection();
            if (this.flowDirection != newFlowDirection)
            {
                this.flowDirection = newFlowDirection;
                this.horizontalRulerContainer.RightToLeft = this.flowDirection == FlowDirection.RightToLeft;
                TranslateHorizontalRulerContainer();
            }

            double totalOffset = 0;
            foreach (SeparatorInfo info in this.Controller.GetHorizontalSeparators())
            {
                Thumb thumb = CreateHorizontalThumb(info);

                this.horizontalMapping[thumb] = info;

                totalOffset += info.LeftMargin * this.scaleFactor.Width;
                totalOffset += info.Offset * this.scaleFactor.Width;

                if (info.Type == SeparatorType.RightMargin)
                {
                    SetRight(thumb, info.Offset * this.scaleFactor.Width);
                }
                else
                {
                    SetLeft(thumb, totalOffset);
                }

                this.horizontalThumbsContainer.Children.Add(thumb);
            }

            // Sorted by enum value first, so margins and columns are grouped by type before
            // position. Drag validation and cascading rely on this order.
            this.sortedHorizontalSeparators = this.horizontalMapping.Keys.OrderBy(t => this.horizontalMapping[t].Type).ThenBy(t => GetLeft(t)).ToList();

            this.LoadIndentThumbsPosition();
            this.CreateTabStopThumbs();
            this.ReCreateHorizontalThumbBackgrounds();
            this.UpdateHorizontalUI();
        }

        /// <summary>
        /// Creates a thumb for each controller tab stop, placed from the left active separator.
        /// Example: position 48, scale 1.5, separator at 96 gives 168, or 24 for mirrored text. It
        /// requires LoadIndentThumbsPosition to have set leftActiveSeparator.
        /// </summary>
        private void CreateTabStopThumbs()
        {
            double leftActiveSeparatorOffset = GetLeft(this.leftActiveSeparator);
            foreach (TabStopInfo info in this.Controller.GetTabStops())
            {
                RulerThumb thumb = CreateTabStop(info);
                this.tabStopMapping[thumb] = info;

                if (this.textFlowDirection == this.flowDirection)
                {
                    SetLeft(thumb, info.Position * this.scaleFactor.Width + leftActiveSeparatorOffset);
                }
                else
                {
                    SetLeft(thumb, leftActiveSeparatorOffset - info.Position * this.scaleFactor.Width);
                }

                this.horizontalThumbsContainer.Children.Add(thumb);
            }
        }

        /// <summary>
        /// Re-places existing tab stop thumbs from their stored document positions after the left
        /// active separator moved; it does nothing before that separator is known.
        /// </summary>
        private void UpdateTabStopsPositions()
        {
            if (this.page.Width <= 0 || this.leftActiveSeparator == null)
            {
                return;
            }

            double leftActiveSeparatorOffset = GetLeft(this.leftActiveSeparator);

            foreach(RulerThumb thumb in this.tabStopMapping.Keys){
                if (this.textFlowDirection == this.flowDirection)
                {
                    SetLeft(thumb, leftActiveSeparatorOffset + this.tabStopMapping[thumb].Position * this.scaleFactor.Width);
                }
                else
                {
                    SetLeft(thumb, leftActiveSeparatorOffset - this.tabStopMapping[thumb].Position * this.scaleFactor.Width);
                }
            }
        }

        /// <summary>
        /// Repositions existing separator thumbs with the same running-total rule as creation,
        /// without recreating them, for example after a page change. It then refreshes backgrounds,
        /// indents, tab stops, margin strips and markers.
        /// </summary>
        private void UpdateHorizontalThumbsPosition()
        {
            if (this.page.Width <= 0)
            {
                return;
            }

            double totalOffset = 0;

            this.horizontalRulerContainer.Width = GetPageWidth();
            foreach (Thumb thumb in this.horizontalMapping.Keys)
            {
                SeparatorInfo info = this.horizontalMapping[thumb];

                totalOffset += info.LeftMargin * this.scaleFactor.Width;
                totalOffset += info.Offset * this.scaleFactor.Width;

                if (info.Type == SeparatorType.RightMargin)
                {
                    SetRight(thumb, info.Offset * this.scaleFactor.Width);
                }
                else
                {
                    SetLeft(thumb, totalOffset);
                }
            }

            this.ReCreateHorizontalThumbBackgrounds();
            this.UpdateIndentThumbsPosition();
            this.UpdateTabStopsPositions();
            this.UpdateHorizontalUI();
        }

        /// <summary>
        /// Cascades a separator drag: the dragged thumb and every thumb after it in sorted order
        /// move by the same change. A RightMargin in the last slot stays anchored unless it is
        /// itself the one dragged. Example: dragging the first of two columns 10 right also moves
        /// the second column 10 right but leaves the right margin in place. ChangeLeft also carries
        /// indents when an active separator moves.
        /// </summary>
        private void UpdateHorizontalThumbsPosition(Thumb startThumb, double horizontalChange)
        {
            if (this.page.Width <= 0)
            {
                return;
            }

            int thumbNum = this.sortedHorizontalSeparators.Count;
            int separatorIndex = this.sortedHorizontalSeparators.IndexOf(startThumb);
            for (int i = separatorIndex; i < thumbNum; ++i)
            {
                Thumb thumb = this.sortedHorizontalSeparators[i];

                if (i == separatorIndex || i != thumbNum - 1 || this.horizontalMapping[thumb].Type != SeparatorType.RightMargin)
                    ChangeLeft(thumb, horizontalChange);
            }

            this.ReCreateHorizontalThumbBackgrounds();
            this.UpdateHorizontalUI();
            UpdateMarkLine(startThumb, System.Windows.Forms.Orientation.Vertical);
        }

        /// <summary>
        /// Moves a tab stop thumb freely; unlike separators and indents, tab stops have no validity
        /// check.
        /// </summary>
        private void UpdateTabStopThumbPosition(RulerThumb thumb, double horizontalChange)
        {
            if (this.page.Width <= 0)
            {
                return;
            }
            ChangeLeft(thumb, horizontalChange);
            UpdateMarkLine(thumb, System.Windows.Forms.Orientation.Vertical);
        }

        /// <summary>
        /// Asks the controller for the paragraph's text direction, bounding separators and indents,
        /// writing them straight into the fields. It finds the matching thumbs by SeparatorInfo
        /// reference; First throws InvalidOperationException if the controller returns an info not
        /// in the mapping. The indent thumbs removed by ClearHorizontalThumbs are put back before
        /// positioning.
        /// </summary>
        private void LoadIndentThumbsPosition()
        {
            if (this.page.Width <= 0)
            {
                return;
            }

            this.Controller.GetIndents(out this.textFlowDirection, out SeparatorInfo leftSeparator, out SeparatorInfo rightSeparator,
                out this.firstLineIndent, out this.hangingIndent, out this.rightIndent);

            this.leftActiveSeparator = this.horizontalMapping.First(si => si.Value == leftSeparator).Key;
            this.rightActiveSeparator = this.horizontalMapping.First(si => si.Value == rightSeparator).Key;

            if (!this.horizontalThumbsContainer.Children.Contains(this.firstLineIndentThumb))
            {
                this.horizontalThumbsContainer.Children.Add(this.firstLineIndentThumb);
            }
            if (!this.horizontalThumbsContainer.Children.Contains(this.rightIndentThumb))
            {
                this.horizontalThumbsContainer.Children.Add(this.rightIndentThumb);
            }
            if (!this.horizontalThumbsContainer.Children.Contains(this.hangingIndentThumb))
            {
                this.horizontalThumbsContainer.Children.Add(this.hangingIndentThumb);
            }
            if (!this.horizontalThumbsContainer.Children.Contains(this.leftIndentThumb))
            {
                this.horizontalThumbsContainer.Children.Add(this.leftIndentThumb);
            }

            this.UpdateIndentThumbsPosition();
        }

        /// <summary>
        /// The left indent thumb shares the hanging indent's position, while first-line and right
        /// indents are placed independently. For mirrored text the sides swap: first-line and
        /// hanging go left of the left active separator and the right indent goes right of the
        /// right one.
        /// </summary>
        private void UpdateIndentThumbsPosition()
        {
            if (this.leftActiveSeparator == null || this.page.Width <= 0)
            {
                return;
            }

            if (this.textFlowDirection == this.flowDirection)
            {
                SetIndentRightOfTheThumb(this.leftActiveSeparator, this.firstLineIndentThumb, this.firstLineIndent * this.scaleFactor.Width);
                SetIndentRightOfTheThumb(this.leftActiveSeparator, this.hangingIndentThumb, this.hangingIndent * this.scaleFactor.Width);
                SetIndentRightOfTheThumb(this.leftActiveSeparator, this.leftIndentThumb, this.hangingIndent * this.scaleFactor.Width);
                SetIndentLeftOfTheThumb(this.rightActiveSeparator, this.rightIndentThumb, this.rightIndent * this.scaleFactor.Width);
            }
            else
            {
                SetIndentLeftOfTheThumb(this.leftActiveSeparator, this.firstLineIndentThumb, this.firstLineIndent * this.scaleFactor.Width);
                SetIndentLeftOfTheThumb(this.leftActiveSeparator, this.hangingIndentThumb, this.hangingIndent * this.scaleFactor.Width);
                SetIndentLeftOfTheThumb(this.leftActiveSeparator, this.leftIndentThumb, this.hangingIndent * this.scaleFactor.Width);
                SetIndentRightOfTheThumb(this.rightActiveSeparator, this.rightIndentThumb, this.rightIndent * this.scaleFactor.Width);
            }
        }

        /// <summary>
        /// Draws a band over each interior table column separator covering the cell paddings on
        /// both sides. Example: paddings 5 and 5 at scale 1 around a separator at 300 gives a
        /// rectangle from 295, 10 wide. The first and last separators never get a band. Fill is
        /// cleared because pooled rectangles may still hold a marker's fill.
        /// </summary>
        private void ReCreateHorizontalThumbBackgrounds()
        {
            if (this.page.Width <= 0)
            {
                return;
            }

            ClearChildren(horizontalThumbBackgroundsContainer);

            Thumb firstThumb = this.sortedHorizontalSeparators.First();
            Thumb lastThumb = this.sortedHorizontalSeparators.Last();
            foreach (Thumb thumb in this.sortedHorizontalSeparators)
            {
                SeparatorInfo info = this.horizontalMapping[thumb];

                if (thumb == firstThumb || thumb == lastThumb || info.Type != SeparatorType.TableColumn)
                {
                    continue;
                }

                Rectangle background = this.elementPool.CreateObject<Rectangle>(ObjectPool.PoolId.GeneralPool);
                background.ClearValue(Shape.FillProperty);
                background.Width = (info.LeftCellRightPadding + info.RightCellLeftPadding) * this.scaleFactor.Width;
                background.Height = this.horizontalRulerContainer.Height;

                Binding bindContainerStyle = new Binding("ThumbBackgroundStyle");
                bindContainerStyle.Source = this;
                background.SetBinding(RadElement.StyleProperty, bindContainerStyle);

                SetLeft(background, GetLeft(thumb) - info.LeftCellRightPadding * this.scaleFactor.Width);
                SetTop(background, 0);

                this.horizontalThumbBackgroundsContainer.Children.Add(background);
            }
        }

        /// <summary>
        /// Rebuilds the tick marks and numbers. marginMark is the ruler's zero: the first
        /// separator's left when the marker direction matches the ruler, otherwise the distance of
        /// the last separator from the right edge. The start index is negative so ticks also cover
        /// the margin, and numbers use the absolute value so they count outward from zero both
        /// ways. For example, if NumberMarker were 4 and BigMarker 2, index 4 would get a number
        /// and index 2 a big tick. Small ticks are skipped below scale 0.5.
        /// </summary>
        private void ReCreateHorizontalMarkers()
        {
            if (this.page.Width <= 0)
            {
                return;
            }

            Telerik.WinControls.RichTextEditor.UI.FlowDirection markersFlowDirection = this.Controller.GetMarkersFlowDirection();

            ClearChildren(horizontalMarkersContainer);

            UnitTypes unitType = this.MeasurementUnit;
            MarkersGenerationInfo info = MarkersGenerationInfos.GetMarkersGenerationInfo(unitType);

            double pageWidth = GetPageWidth();

            double marginMark = 0;
            if (markersFlowDirection == this.flowDirection)
            {
                marginMark = GetLeft(this.sortedHorizontalSeparators.First());
            }
            else
            {
                marginMark = GetRight(this.sortedHorizontalSeparators.Last());
            }

            double scale = this.scaleFactor.Width;

            int i = (int)Math.Ceiling(Unit.DipToUnit(-marginMark / (info.Increment * scale), unitType));

            for (; Unit.UnitToDip((double)(i * info.Increment) * scale, unitType) < (pageWidth - marginMark); ++i)
            {
                FrameworkElement marker = null;
                if (i % info.NumberMarker == 0 && i != 0)
                {
                    double number = Math.Abs(i) * info.Increment;
                    marker = this.CreateNumberMarker(number.ToString(), Orientation.Horizontal);
                }
                else if (i % info.BigMarker == 0)
                {
                    if (i != 0)
                    {
                        marker = this.CreateBigMarker(Orientation.Horizontal);
                    }
                }
                else if (scale >= 0.5 && i % info.SmallMarker == 0)
                {
                    marker = this.CreateSmallMarker(Orientation.Horizontal);
                }

                if (marker != null)
                {
                    // The tick's unit distance is floored to whole DIPs, given half a DIP, scaled
                    // and shifted by marginMark. Mirrored markers use the same distance from the
                    // right edge.
                    double left = (Math.Floor(Unit.UnitToDip((double)(i * info.Increment), unitType)) + 0.5) * scale;
                    left += marginMark;
                    this.horizontalMarkersContainer.Children.Add(marker);

                    if (this.flowDirection == markersFlowDirection)
                    {
                        SetLeft(marker, left);
                    }
                    else
                    {
                        SetRight(marker, left);
                    }
                }
            }
        }

        /// <summary>
        /// Draws small ticks at the default tab stops that the controller computes for the current
        /// paragraph width. They are measured from the left active separator, rightwards or
        /// mirrored leftwards like real tab stops.
        /// </summary>
        private void ReCreateDefaultTabStops()
        {
            if (this.page.Width <= 0)
            {
                return;
            }

            ClearChildren(this.tabStopMarkersContainer);

            double offset = GetLeft(this.leftActiveSeparator);
            foreach (double stopPosition in this.Controller.GetDefaultTabStopsByWidth(GetParagraphWidth()))
            {
                FrameworkElement stop = this.CreateTabStopMarker();

                if (this.flowDirection == this.textFlowDirection)
                {
                    SetLeft(stop, offset + stopPosition * this.scaleFactor.Width);
                }
                else
                {
                    SetLeft(stop, offset - stopPosition * this.scaleFactor.Width);
                }

                this.tabStopMarkersContainer.Children.Add(stop);
            }
        }

        /// <summary>
        /// Sizes the grey strips before the first and after the last separator, and the white strip
        /// between them. When an end separator is a table column, the white strip is inset by its
        /// cell padding. Widths are clamped at 0 so crossed positions never give negative sizes.
        /// Example: first margin 96, last 720, page 816 gives grey 96, white 624 and grey 96.
        /// </summary>
        private void UpdateHorizontalPageMargins()
        {
            if (this.page.Width <= 0)
            {
                return;
            }

            Thumb firstMargin = this.sortedHorizontalSeparators.First();
            SeparatorInfo firstMarginInfo = this.horizontalMapping[firstMargin];

            Thumb secondMargin = this.sortedHorizontalSeparators.Last();
            SeparatorInfo secondMarginInfo = this.horizontalMapping[secondMargin];

            double firstMarginOffset = GetLeft(firstMargin);
            if (firstMarginInfo.Type == SeparatorType.TableColumn)
            {
                firstMarginOffset += firstMarginInfo.RightCellLeftPadding * this.scaleFactor.Width;
            }

            double secondMarginOffset = GetLeft(secondMargin);
            if (secondMarginInfo.Type == SeparatorType.TableColumn)
            {
                secondMarginOffset -= secondMarginInfo.LeftCellRightPadding * this.scaleFactor.Width;
            }

            this.leftMarginBackground.Width = Math.Max(firstMarginOffset, 0);

            SetLeft(this.pageHorizontalBackground, firstMarginOffset);
            this.pageHorizontalBackground.Width = Math.Max(secondMarginOffset - firstMarginOffset, 0);

            SetLeft(this.rightMarginBackground, secondMarginOffset);
            this.rightMarginBackground.Width = Math.Max(GetPageWidth() - secondMarginOffset, 0);
        }

        /// <summary>
        /// Collapses the horizontal ruler when the page has no width. Otherwise it shows and sizes
        /// the container, then builds the thumbs the first time or repositions them on later calls.
        /// </summary>
        private void UpdateHorizontalRulerContainerSizeAndPosition()
        {
            if (!this.CreateHorizontalRuler)
            {
                return;
            }

            if (this.page.Width <= 0)
            {
                this.horizontalRulerContainer.Visibility = ElementVisibility.Collapsed;
                this.IsHorizontalRulerVisible = false;
            }
            else
            {
                this.horizontalRulerContainer.Visibility = ElementVisibility.Visible;
                this.horizontalRulerContainer.Width = GetPageWidth();

                // The container is placed at page.X, the same as on the flow-direction path.
                SetLeft(this.horizontalRulerContainer, this.page.X);

                if (this.IsHorizontalRulerVisible)
                {
                    this.UpdateHorizontalThumbsPosition();
                }
                else
                {
                    this.CreateHorizontalSeparatorThumbs();
                }

                this.IsHorizontalRulerVisible = true;
            }
        }

        /// <summary>
        /// Order matters little here, but all three depend on the separator thumbs already being
        /// positioned.
        /// </summary>
        private void UpdateHorizontalUI()
        {
            this.UpdateHorizontalPageMargins();
            this.ReCreateHorizontalMarkers();
            this.ReCreateDefaultTabStops();
        }

        /// <summary>
        /// Decides whether a separator may move by a proposed canvas change; fixed separators never
        /// move. Leftward, the first separator is stopped only if it is a left margin going below
        /// 0. Any other separator must keep a gap from the previous separator's padding edge:
        /// MinTableColumnSeparatorMargin for columns, otherwise MIN_SEPARATORS_MARGIN. When the
        /// thumb is the paragraph's right bound (or left bound for mirrored text), room is also
        /// reserved for the larger of the first-line and hanging indents and for the right indent.
        /// </summary>
        private bool IsValidHorizontalDrag(Thumb thumb, double horizontalChange)
        {
            SeparatorInfo info = this.horizontalMapping[thumb];
            if (info.IsFixed)
            {
                return false;
            }

            if (horizontalChange < 0)
            {
                int index = this.sortedHorizontalSeparators.IndexOf(thumb);
                // The left page separator
                if (index == 0)
                {
                    if (info.Type == SeparatorType.LeftMargin && GetLeft(thumb) + horizontalChange < 0)
                    {
                        return false;
                    }

                    return true;
                }

                Thumb previousThumb = this.sortedHorizontalSeparators[index - 1];

                double rightPaddingPrev = GetLeft(previousThumb) + this.horizontalMapping[previousThumb].RightCellLeftPadding * this.scaleFactor.Width;
                double leftPaddingCurrent = GetLeft(thumb) - info.LeftCellRightPadding * this.scaleFactor.Width;

                if (info.Type == SeparatorType.TableColumn)
                {
                    return leftPaddingCurrent + horizontalChange - rightPaddingPrev >= MinTableColumnSeparatorMargin;
                }

                if(this.flowDirection == this.textFlowDirection && thumb == this.rightActiveSeparator)
                {
                    rightPaddingPrev += Math.Max(this.firstLineIndent, this.hangingIndent);
                    leftPaddingCurrent -= this.rightIndent;
                } else if(this.flowDirection != this.textFlowDirection && thumb == this.leftActiveSeparator)
                {
                    rightPaddingPrev += this.rightIndent;
                    leftPaddingCurrent -= Math.Max(this.firstLineIndent, this.hangingIndent);
                }
                return leftPaddingCurrent + horizontalChange - rightPaddingPrev >= DocumentDefaultSettings.MIN_SEPARATORS_MARGIN;
            }
            else
            {
                // Rightward moves are limited by the right end. Without a trailing right margin,
                // only a left margin is checked, against the page width. With one, the margin
                // itself may reach the page width. Other thumbs are checked on the gap between the
                // second-to-last separator and the right margin, because the cascade moves
                // everything up to that second-to-last separator and only that gap shrinks.
                int count = this.sortedHorizontalSeparators.Count;
                Thumb lastThumb = this.sortedHorizontalSeparators[count - 1];
                SeparatorType type = this.horizontalMapping[lastThumb].Type;

                if (type != SeparatorType.RightMargin)
                {
                    if (this.horizontalMapping[thumb].Type == SeparatorType.LeftMargin)
                    {
                        return GetPageWidth() >= GetLeft(thumb) + horizontalChange;
                    }
                    return true;
                }

                if (thumb == lastThumb)
                {
                    return GetPageWidth() >= GetLeft(lastThumb) + horizontalChange;
                }

                Thumb previousThumb = this.sortedHorizontalSeparators[count - 2];

                double rightPaddingPrev = GetLeft(previousThumb) + this.horizontalMapping[previousThumb].RightCellLeftPadding * this.scaleFactor.Width;
                double leftPaddingCurrent = GetLeft(lastThumb) - this.horizontalMapping[lastThumb].LeftCellRightPadding * this.scaleFactor.Width;

                if (this.flowDirection == this.textFlowDirection && this.horizontalMapping[lastThumb].Type == SeparatorType.RightMargin && lastThumb == this.rightActiveSeparator)
                {
                    rightPaddingPrev += Math.Max(this.firstLineIndent, this.hangingIndent);
                    leftPaddingCurrent -= this.rightIndent;
                }
                else if (this.flowDirection != this.textFlowDirection && this.horizontalMapping[lastThumb].Type == SeparatorType.RightMargin && lastThumb == this.leftActiveSeparator)
                {
                    rightPaddingPrev += this.rightIndent;
                    leftPaddingCurrent -= Math.Max(this.firstLineIndent, this.hangingIndent);
                }

                return leftPaddingCurrent - (rightPaddingPrev + horizontalChange) >= DocumentDefaultSettings.MIN_SEPARATORS_MARGIN;
            }
        }

        /// <summary>
        /// Bounds an indent drag in canvas pixels, returning false for thumbs it does not know. For
        /// matching directions, leftward moves of first-line and hanging indents (or the leftmost
        /// of them for the left indent) may not pass the smaller of 0 and the separator's padding
        /// edge. The right indent keeps MIN_SEPARATORS_MARGIN times the scale from the rightmost of
        /// those two. Rightward moves keep the same gap from the right indent, and the right indent
        /// itself may not pass the larger of the page width and its separator's padding edge.
        /// </summary>
        private bool IsValidIndentDrag(RulerThumb thumb, double horizontalChange)
        {
            if (this.flowDirection == this.textFlowDirection)
            {
                if (horizontalChange < 0)
                {
                    if (thumb == this.firstLineIndentThumb || thumb == this.hangingIndentThumb)
                    {
                        return GetLeft(thumb) + horizontalChange >= Math.Min(0, GetLeft(this.leftActiveSeparator) + this.horizontalMapping[this.leftActiveSeparator].RightCellLeftPadding * this.scaleFactor.Width);
                    }
                    else if (thumb == this.leftIndentThumb)
                    {
                        double marginLeft = Math.Min(GetLeft(this.firstLineIndentThumb), GetLeft(this.hangingIndentThumb));
                        return marginLeft + horizontalChange >= Math.Min(0, GetLeft(this.leftActiveSeparator) + this.horizontalMapping[this.leftActiveSeparator].RightCellLeftPadding * this.scaleFactor.Width);
                    }
                    else if (thumb == this.rightIndentThumb)
                    {
                        double marginLeft = Math.Max(GetLeft(this.firstLineIndentThumb), GetLeft(this.hangingIndentThumb));
                        double rightMargin = GetLeft(this.rightIndentThumb) + horizontalChange;

                        return rightMargin - marginLeft >= DocumentDefaultSettings.MIN_SEPARATORS_MARGIN * this.scaleFactor.Width;
                    }
                }
                else
                {
                    if (thumb == this.firstLineIndentThumb || thumb == this.hangingIndentThumb)
                    {
                        double marginLeft = GetLeft(thumb) + horizontalChange;
                        double marginRight = GetLeft(this.rightIndentThumb);

                        return marginRight - marginLeft >= DocumentDefaultSettings.MIN_SEPARATORS_MARGIN * this.scaleFactor.Width;
                    }
                    else if (thumb == this.leftIndentThumb)
                    {
                        double marginLeft = Math.Max(GetLeft(this.firstLineIndentThumb), GetLeft(this.hangingIndentThumb)) + horizontalChange;
                        double marginRight = GetLeft(this.rightIndentThumb);

                        return marginRight - marginLeft >= DocumentDefaultSettings.MIN_SEPARATORS_MARGIN * this.scaleFactor.Width;
                    }
                    else if (thumb == this.rightIndentThumb)
                    {
                        return GetLeft(thumb) + horizontalChange <= Math.Max(GetPageWidth(), GetLeft(this.rightActiveSeparator) - this.horizontalMapping[this.rightActiveSeparator].LeftCellRightPadding * this.scaleFactor.Width);
                    }
                }

                return false;
            }

            // Mirrored text swaps the roles: the right indent sits on the left and the other
            // indents on the right. When firstLineIndent is negative, only the hanging indent
            // defines the text's near edge for the gap check.
            if (horizontalChange < 0)
            {
                if (thumb == this.rightIndentThumb)
                {
                    return GetLeft(thumb) + horizontalChange >= Math.Min(0, GetLeft(this.rightActiveSeparator) + this.horizontalMapping[this.rightActiveSeparator].RightCellLeftPadding * this.scaleFactor.Width);
                }
                else if (thumb == this.firstLineIndentThumb || thumb == this.hangingIndentThumb || thumb == this.leftIndentThumb)
                {
                    double rightIndent = GetLeft(this.rightIndentThumb);
                    double leftIndent;
                    if (this.firstLineIndent >= 0)
                    {
                        leftIndent = Math.Min(GetLeft(this.firstLineIndentThumb), GetLeft(this.hangingIndentThumb)) + horizontalChange;
                    }
                    else
                    {
                        leftIndent = GetLeft(hangingIndentThumb) + horizontalChange;
                    }
                    return leftIndent - rightIndent >= DocumentDefaultSettings.MIN_SEPARATORS_MARGIN * this.scaleFactor.Width;
                }
            }
            else
            {
                if (thumb == this.rightIndentThumb)
                {
                    double rightMargin = GetLeft(thumb) + horizontalChange;
                    double leftMargin;
                    if (this.firstLineIndent >= 0)
                    {
                        leftMargin = Math.Min(GetLeft(this.firstLineIndentThumb), GetLeft(this.hangingIndentThumb));
                    }
                    else
                    {
                        leftMargin = GetLeft(this.hangingIndentThumb);
                    }
                    return leftMargin - rightMargin >= DocumentDefaultSettings.MIN_SEPARATORS_MARGIN * this.scaleFactor.Width;
                }
                else if (thumb == this.firstLineIndentThumb || thumb == this.hangingIndentThumb)
                {
                    return GetLeft(thumb) + horizontalChange <= Math.Max(GetPageWidth(), GetLeft(this.leftActiveSeparator) - this.horizontalMapping[this.leftActiveSeparator].LeftCellRightPadding * this.scaleFactor.Width);
                }
                else if (thumb == this.leftIndentThumb)
                {
                    double leftMargin = Math.Max(GetLeft(this.firstLineIndentThumb), GetLeft(this.hangingIndentThumb));
                    return leftMargin + horizontalChange <= Math.Max(GetPageWidth(), GetLeft(this.leftActiveSeparator) - this.horizontalMapping[this.leftActiveSeparator].LeftCellRightPadding * this.scaleFactor.Width);
                }
            }

            return false;
        }

        /// <summary>
        /// Showing the ruler rebuilds its thumbs. Hiding it clears them and resets the visible
        /// flag, so the next container update rebuilds instead of repositioning.
        /// </summary>
        private void OnCreateHorizontalRulerChanged()
        {
            if (!this.hasAppliedTemplate)
            {
                return;
            }

            if (this.createHorizontalRuler)
            {
                this.horizontalRulerContainer.Visibility = ElementVisibility.Visible;
                this.CreateHorizontalSeparatorThumbs();
            }
            else
            {
                this.horizontalRulerContainer.Visibility = ElementVisibility.Collapsed;
                this.ClearHorizontalThumbs();
                this.IsHorizontalRulerVisible = false;
            }
        }

        internal double GetTop(UIElement thumb)
        {
            return Canvas.GetTop(thumb);
        }

        /// <summary>
        /// Distance from the scaled page's bottom edge; SetBottom reverses it.
        /// </summary>
        internal double GetBottom(UIElement thumb)
        {
            return GetPageHeight() - Canvas.GetTop(thumb);
        }

        /// <summary>
        /// Vertical counterpart of GetHorizontalOffset. Top margins are measured from the page top
        /// and bottom margins from the page bottom; other separators are measured from the previous
        /// sorted separator. The result is converted to document units and the separator's
        /// TopMargin removed.
        /// </summary>
        internal double GetVerticalOffset(Thumb thumb)
        {
            SeparatorInfo info = this.verticalMapping[thumb];
            SeparatorType type = info.Type;

            double offset;

            switch (type)
            {
                case SeparatorType.TopMargin:
                    offset = GetTop(thumb);
                    break;
                case SeparatorType.BottomMargin:
                    offset = GetBottom(thumb);
                    break;
                default:
                    int i = this.sortedVerticalSeparators.IndexOf(thumb);
                    offset = GetTop(thumb) - GetTop(this.sortedVerticalSeparators[i - 1]);
                    break;
            }

            offset = offset / this.scaleFactor.Height;
            offset = offset - info.TopMargin;

            return offset;
        }

        private void SetTop(UIElement thumb, double offset)
        {
            Canvas.SetTop(thumb, offset);
        }

        /// <summary>
        /// Unlike ChangeLeft, no other thumbs follow a vertical move.
        /// </summary>
        private void ChangeTop(UIElement thumb, double horizontalChange)
        {
            double oldOffset = GetTop(thumb);
            SetTop(thumb, oldOffset + horizontalChange);
        }

        private void SetBottom(UIElement thumb, double offset)
        {
            Canvas.SetTop(thumb, GetPageHeight() - offset);
        }

        /// <summary>
        /// Every supported vertical type gets the same invisible 6-high hit area, shifted up 3 to
        /// straddle the line; other types throw ArgumentException. Fixed separators are disabled,
        /// and handlers are removed in ClearVerticalThumbs.
        /// </summary>
        private Thumb CreateVerticalThumb(SeparatorInfo info)
        {
            Thumb thumb = this.elementPool.CreateObject<Thumb>(ObjectPool.PoolId.GeneralPool);

            Binding thumbStyleBinding = new Binding();

            switch (info.Type)
            {
                case SeparatorType.TopMargin:
                case SeparatorType.TableRow:
                case SeparatorType.BottomMargin:
                    thumbStyleBinding.Path = new PropertyPath("VerticalThumbStyle");
                    thumb.Cursor = System.Windows.Forms.Cursors.SizeNS;
                    thumb.Margin = new System.Windows.Forms.Padding(0, -3, 0, 0);
                    thumb.ThumbSize = new System.Drawing.SizeF(14, 6);
                    thumb.Opacity = 0;
                    break;
                default:
                    throw new ArgumentException("Unsupported vertical separator type.");
            }

            thumbStyleBinding.Source = this;
            thumb.SetBinding(RadElement.StyleProperty, thumbStyleBinding);

            thumb.DragStarted += new EventHandler<DragStartedEventArgs>(this.VerticalThumb_DragStarted);
            thumb.DragDelta += new EventHandler<DragDeltaEventArgs>(this.VerticalSeparator_DragDelta);
            thumb.DragCompleted += new EventHandler<DragCompletedEventArgs>(this.VerticalSeparator_DragCompleted);

            if (info.IsFixed)
            {
                thumb.Enabled = false;
            }
            else
            {
                SetHitTestVisibleBinding(thumb);
            }

            return thumb;
        }

        /// <summary>
        /// Releases vertical thumbs and row backgrounds to the pool and detaches their handlers;
        /// tops are reset to 0 before reuse.
        /// </summary>
        private void ClearVerticalThumbs()
        {
            if (!this.hasAppliedTemplate)
            {
                return;
            }

            ClearChildren(verticalThumbsContainer);
            ClearChildren(verticalThumbBackgroundsContainer);

            foreach (Thumb thumb in this.verticalMapping.Keys)
            {
                thumb.DragStarted -= new EventHandler<DragStartedEventArgs>(this.VerticalThumb_DragStarted);
                thumb.DragDelta -= new EventHandler<DragDeltaEventArgs>(this.VerticalSeparator_DragDelta);
                thumb.DragCompleted -= new EventHandler<DragCompletedEventArgs>(this.VerticalSeparator_DragCompleted);

                SetTop(thumb, 0);
            }

            this.verticalMapping.Clear();
        }

        /// <summary>
        /// Full rebuild of the vertical ruler, under the same preconditions as the horizontal one
        /// but checking the page height. Tops accumulate TopMargin plus Offset in order, and bottom
        /// margins are placed from the page bottom. Example at scale 1 with height 1056: top margin
        /// 96 and bottom margin 96 go to 96 and 960.
        /// </summary>
        private void CreateVerticalSeparatorThumbs()
        {
            if (!this.hasAppliedTemplate || this.Controller == null || !this.CreateVerticalRuler)
            {
                return;
            }

            this.page = this.Controller.GetPageSizeAndPosition();

            if (this.page.Height <= 0)
            {
                return;
            }

            ClearVerticalThumbs();

            double totalOffset = 0;

            foreach (SeparatorInfo info in this.Controller.GetVerticalSeparators())
            {
                Thumb thumb = CreateVerticalThumb(info);

                this.verticalMapping[thumb] = info;

                totalOffset += info.TopMargin * this.scaleFactor.Height;
                totalOffset += info.Offset * this.scaleFactor.Height;

                if (info.Type == SeparatorType.BottomMargin)
                {
                    SetBottom(thumb, info.Offset * this.scaleFactor.Height);
                }
                else
                {
                    SetTop(thumb, totalOffset);
                }

                this.verticalThumbsContainer.Children.Add(thumb);
            }

            this.sortedVerticalSeparators = this.verticalMapping.Keys.OrderBy(t => this.verticalMapping[t].Type).ThenBy(t => GetTop(t)).ToList();

            this.ReCreateVerticalThumbBackgrounds();
            this.UpdateVerticalUI();
        }

        /// <summary>
        /// Repositions existing vertical thumbs with the creation rule, then refreshes row
        /// backgrounds, margin strips and markers.
        /// </summary>
        private void UpdateVerticalThumbsPosition()
        {
            if (this.page.Height <= 0)
            {
                return;
            }

            double totalOffset = 0;
            foreach (Thumb thumb in this.verticalMapping.Keys)
            {
                SeparatorInfo info = this.verticalMapping[thumb];

                totalOffset += info.TopMargin * this.scaleFactor.Height;
                totalOffset += info.Offset * this.scaleFactor.Height;

                if (info.Type == SeparatorType.BottomMargin)
                {
                    SetBottom(thumb, info.Offset * this.scaleFactor.Height);
                }
                else
                {
                    SetTop(thumb, totalOffset);
                }
            }

            this.ReCreateVerticalThumbBackgrounds();
            this.UpdateVerticalUI();
        }

        /// <summary>
        /// Cascades a vertical drag to all later separators except a trailing bottom margin, which
        /// stays anchored unless it is the one dragged, matching the horizontal rule.
        /// </summary>
        private void UpdateVerticalThumbsPosition(Thumb startThumb, double verticalChange)
        {
            if (this.page.Height <= 0)
            {
                return;
            }

            int thumbNum = this.sortedVerticalSeparators.Count;
            int separatorIndex = this.sortedVerticalSeparators.IndexOf(startThumb);
            for (int i = separatorIndex; i < thumbNum; ++i)
            {
                Thumb thumb = this.sortedVerticalSeparators[i];

                if (i == separatorIndex || i != thumbNum - 1 || this.verticalMapping[thumb].Type != SeparatorType.BottomMargin)
                    ChangeTop(this.sortedVerticalSeparators[i], verticalChange);
            }
            UpdateMarkLine(startThumb, System.Windows.Forms.Orientation.Horizontal);

            this.ReCreateVerticalThumbBackgrounds();
            this.UpdateVerticalUI();
        }

        /// <summary>
        /// Draws a fixed-height band at the top of each interior table row separator; the first and
        /// last separators are skipped. Fill is cleared on the pooled rectangle before styling.
        /// </summary>
        private void ReCreateVerticalThumbBackgrounds()
        {
            if (this.page.Height <= 0)
            {
                return;
            }

            ClearChildren(verticalThumbBackgroundsContainer);

            Thumb firstThumb = this.sortedVerticalSeparators.First();
            Thumb lastThumb = this.sortedVerticalSeparators.Last();
            foreach (Thumb thumb in this.sortedVerticalSeparators)
            {
                SeparatorInfo info = this.verticalMapping[thumb];
                if (thumb == firstThumb || thumb == lastThumb || info.Type != SeparatorType.TableRow)
                {
                    continue;
                }

                Rectangle background = this.elementPool.CreateObject<Rectangle>(ObjectPool.PoolId.GeneralPool);
                background.Width = this.verticalRulerContainer.Width;
                background.Height = TableRowThumbBackgroundHeight;
                background.ClearValue(Shape.FillProperty);

                Binding bindContainerStyle = new Binding("ThumbBackgroundStyle");
                bindContainerStyle.Source = this;
                background.SetBinding(RadElement.StyleProperty, bindContainerStyle);

                SetTop(background, GetTop(thumb));
                SetLeft(background, 0);

                this.verticalThumbBackgroundsContainer.Children.Add(background);
            }
        }

        /// <summary>
        /// Vertical tick marks, with zero at the first sorted separator and counting outward both
        /// ways. Unlike the horizontal ruler there is no mirroring. The half-DIP offset, scaling
        /// and the 0.5 scale limit on small ticks work the same way.
        /// </summary>
        private void ReCreateVerticalMarkers()
        {
            if (this.page.Width <= 0)
            {
                return;
            }

            ClearChildren(verticalMarkersContainer);

            UnitTypes unitType = this.MeasurementUnit;
            MarkersGenerationInfo info = MarkersGenerationInfos.GetMarkersGenerationInfo(unitType);

            double pageHeight = GetPageHeight();

            double marginMark = GetTop(this.sortedVerticalSeparators.First());
            double scale = this.scaleFactor.Height;

            int i = (int)Math.Ceiling(Unit.DipToUnit(-marginMark / (info.Increment * scale), unitType));

            for (; Unit.UnitToDip((double)(i * info.Increment) * scale, unitType) < (pageHeight - marginMark); ++i)
            {
                FrameworkElement marker = null;
                if (i % info.NumberMarker == 0 && i != 0)
                {
                    double number = Math.Abs(i) * info.Increment;
                    marker = this.CreateNumberMarker(number.ToString(), Orientation.Vertical);
                }
                else if (i % info.BigMarker == 0)
                {
                    if (i != 0)
                    {
                        marker = this.CreateBigMarker(Orientation.Vertical);
                    }
                }
                else if (scale >= 0.5 && i % info.SmallMarker == 0)
                {
                    marker = this.CreateSmallMarker(Orientation.Vertical);
                }

                if (marker != null)
                {
                    double top = Math.Floor(Unit.UnitToDip((double)(i * info.Increment), unitType)) + 0.5;
                    top *= scale;
                    top += marginMark;
                    this.verticalMarkersContainer.Children.Add(marker);
                    SetTop(marker, top);
                }
            }
        }

        /// <summary>
        /// Sizes the grey strips above the first and below the last separator, and the white strip
        /// between them, clamping at 0. No cell padding is applied vertically.
        /// </summary>
        private void UpdateVerticalPageMargins()
        {
            if (this.page.Height <= 0)
            {
                return;
            }

            Thumb firstMargin = this.sortedVerticalSeparators.First();
            Thumb secondMargin = this.sortedVerticalSeparators.Last();

            double firstMarginOffset = GetTop(firstMargin);
            double secondMarginOffset = GetTop(secondMargin);

            this.topMarginBackground.Height = Math.Max(firstMarginOffset, 0);

            SetTop(this.pageVerticalBackground, firstMarginOffset);
            this.pageVerticalBackground.Height = Math.Max(secondMarginOffset - firstMarginOffset, 0);

            SetTop(this.bottomMarginBackground, secondMarginOffset);
            this.bottomMarginBackground.Height = Math.Max(GetPageHeight() - secondMarginOffset, 0);
        }

        /// <summary>
        /// Collapses the vertical ruler when the page has no height. Otherwise it sizes the ruler
        /// and places it at page.Y, then builds or repositions it.
        /// </summary>
        private void UpdateVerticalRulerContainerSizeAndPosition()
        {
            if (!this.CreateVerticalRuler)
            {
                return;
            }

            if (this.page.Height <= 0)
            {
                this.verticalRulerContainer.Visibility = ElementVisibility.Collapsed;
                this.IsVerticalRulerVisible = false;
            }
            else
            {
                this.verticalRulerContainer.Visibility = ElementVisibility.Visible;
                this.verticalRulerContainer.Height = GetPageHeight();

                SetTop(this.verticalRulerContainer, this.page.Y);

                if (this.IsVerticalRulerVisible)
                {
                    this.UpdateVerticalThumbsPosition();
                }
                else
                {
                    this.CreateVerticalSeparatorThumbs();
                }

                this.IsVerticalRulerVisible = true;
            }
        }

        private void UpdateVerticalUI()
        {
            this.UpdateVerticalPageMargins();
            this.ReCreateVerticalMarkers();
        }

        /// <summary>
        /// Upward, a first TopMargin must stay strictly below 0 after the move, and a first
        /// separator of any other type moves freely. Other separators must stay MinVerticalMargin
        /// below the previous one; a bottom margin is measured from the top margin when the list
        /// starts with one. Downward, a top margin must stay MinVerticalMargin above a trailing
        /// bottom margin, and other thumbs may not pass the page height. With fewer than two
        /// separators any downward move is allowed.
        /// </summary>
        private bool IsValidVerticalDrag(Thumb thumb, double verticalChange)
        {
            SeparatorInfo info = this.verticalMapping[thumb];
            if (info.IsFixed)
            {
                return false;
            }

            SeparatorType type = info.Type;

            if (verticalChange < 0)
            {
                int index = this.sortedVerticalSeparators.IndexOf(thumb);

                if (index == 0)
                {
                    if (type == SeparatorType.TopMargin)
                    {
                        return GetTop(thumb) + verticalChange > 0;
                    }
                    return true;
                }

                Thumb previousThumb = this.sortedVerticalSeparators[index - 1];

                double startFirstSeparator;
                if (this.verticalMapping[thumb].Type == SeparatorType.BottomMargin)
                {
                    if (this.verticalMapping[this.sortedVerticalSeparators[0]].Type == SeparatorType.TopMargin)
                    {
                        startFirstSeparator = GetTop(this.sortedVerticalSeparators[0]);
                    }
                    else
                    {
                        return GetTop(thumb) + verticalChange > 0;
                    }
                }
                else
                {
                    startFirstSeparator = GetTop(previousThumb);
                }

                return GetTop(thumb) + verticalChange - startFirstSeparator >= MinVerticalMargin;
            }
            else
            {
                int count = this.sortedVerticalSeparators.Count;
                if (count < 2)
                {
                    return true;
                }
                Thumb lastThumb = this.sortedVerticalSeparators[count - 1];
                type = this.verticalMapping[lastThumb].Type;

                if (this.verticalMapping[thumb].Type == SeparatorType.TopMargin && type == SeparatorType.BottomMargin)
                {
                    return GetTop(lastThumb) - (GetTop(thumb) + verticalChange) >= MinVerticalMargin;
                }

                return GetPageHeight() >= GetTop(thumb) + verticalChange;
            }
        }

        private void OnCreateVerticalRulerChanged()
        {
            if (!this.hasAppliedTemplate)
            {
                return;
            }

            if (this.createVerticalRuler)
            {
                this.verticalRulerContainer.Visibility = ElementVisibility.Visible;
                this.CreateVerticalSeparatorThumbs();
            }
            else
            {
                this.verticalRulerContainer.Visibility = ElementVisibility.Collapsed;
                this.ClearVerticalThumbs();
                this.IsVerticalRulerVisible = false;
            }
        }

        /// <summary>
        /// Number label from the pool, reset to position 0 and an empty style before use. It is
        /// centred on the tick through PositionOffset -10, half its 20 width. Vertical labels are
        /// rotated -90 degrees around their centre and use a different offset.
        /// </summary>
        private FrameworkElement CreateNumberMarker(string number, Orientation orientation)
        {
            TextBlock marker = this.elementPool.CreateObject<TextBlock>(ObjectPool.PoolId.GeneralPool);
            SetLeft(marker, 0);
            SetTop(marker, 0);

            marker.Style=null;
            marker.FontFamily = new FontFamily("Arial");
            marker.Foreground = this.MarkersBrush;
            marker.FontSize = 9;
            marker.Text = number;
            marker.Width = NumberMarkerWidth;
            marker.Height = NumberMarkerHeight;
            marker.TextAlignment = TextAlignment.Center;
            marker.RenderTransformOrigin = new Point(0.5, 0.5);

            if (orientation == Orientation.Horizontal)
            {
                marker.PositionOffset = new System.Drawing.SizeF(-10, 2);
            }
            else
            {
                marker.AngleTransform = -90;
                marker.PositionOffset = new System.Drawing.SizeF(-3, -5);
            }

            return marker;
        }

        /// <summary>
        /// One-by-three default tab tick, one DIP from the top of the tab marker canvas.
        /// </summary>
        private FrameworkElement CreateTabStopMarker()
        {
            Rectangle marker = this.elementPool.CreateObject<Rectangle>(ObjectPool.PoolId.GeneralPool);
            marker.Style = null;
            marker.Fill = this.MarkersBrush;
            marker.Width = 1;
            marker.Height = 3;
            marker.SetValue(Canvas.LeftProperty, 0.0);
            marker.SetValue(Canvas.TopProperty, 1.0);

            return marker;
        }

        /// <summary>
        /// Big tick, 5 long across the ruler, starting 4.5 in, in the markers brush.
        /// </summary>
        private FrameworkElement CreateBigMarker(Orientation orientation)
        {
            Rectangle marker = this.elementPool.CreateObject<Rectangle>(ObjectPool.PoolId.GeneralPool);
            marker.Style = null;
            marker.Fill = this.MarkersBrush;

            if (orientation == Orientation.Horizontal)
            {
                marker.Width = 1;
                marker.Height = 5;
                marker.SetValue(Canvas.TopProperty, 4.5);
                marker.SetValue(Canvas.LeftProperty, 0.0);
            }
            else
            {
                marker.Width = 5;
                marker.Height = 1;
                marker.SetValue(Canvas.LeftProperty, 4.5);
                marker.SetValue(Canvas.TopProperty, 0.0);
            }

            return marker;
        }

        /// <summary>
        /// Small tick, 2 long, starting 6 in, so it sits in the middle band of the ruler.
        /// </summary>
        private FrameworkElement CreateSmallMarker(Orientation orientation)
        {
            Rectangle marker = this.elementPool.CreateObject<Rectangle>(ObjectPool.PoolId.GeneralPool);
            marker.Style = null;
            marker.Fill = this.MarkersBrush;
            if (orientation == Orientation.Horizontal)
            {
                marker.Width = 1;
                marker.Height = 2;
                marker.SetValue(Canvas.LeftProperty, 0.0);
                marker.SetValue(Canvas.TopProperty, 6.0);
            }
            else
            {
                marker.Width = 2;
                marker.Height = 1;
                marker.SetValue(Canvas.TopProperty, 0.0);
                marker.SetValue(Canvas.LeftProperty, 6.0);
            }

            return marker;
        }

        /// <summary>
        /// Converts the selector's tab type to the document tab type; non-tab types fall back to
        /// Left.
        /// </summary>
        private TabStopType GetTabStopTypeFromRulerThumbType(RulerThumbType type)
        {
            switch (type)
            {
                case RulerThumbType.LeftTabStop:
                    return TabStopType.Left;
                case RulerThumbType.CenterTabStop:
                    return TabStopType.Center;
                case RulerThumbType.RightTabStop:
                    return TabStopType.Right;
                case RulerThumbType.DecimalTabStop:
                    return TabStopType.Decimal;
                default:
                    return TabStopType.Left;
            }
        }

        /// <summary>
        /// Reverse mapping used when drawing controller tab stops; unknown types are drawn as left
        /// tab stops.
        /// </summary>
        private RulerThumbType GetRulerThumbTypeFromTabStopType(TabStopType type)
        {
            switch (type)
            {
                case TabStopType.Left:
                    return RulerThumbType.LeftTabStop;
                case TabStopType.Center:
                    return RulerThumbType.CenterTabStop;
                case TabStopType.Right:
                    return RulerThumbType.RightTabStop;
                case TabStopType.Decimal:
                    return RulerThumbType.DecimalTabStop;
                default:
                    return RulerThumbType.LeftTabStop;
            }
        }

        #region Utilities

        /// <summary>
        /// Page height in canvas pixels: the unscaled height times the vertical scale factor.
        /// </summary>
        private double GetPageHeight()
        {
            return this.page.Height * this.scaleFactor.Height;
        }

        /// <summary>
        /// Page width in canvas pixels: the unscaled width times the horizontal scale factor.
        /// </summary>
        private double GetPageWidth()
        {
            return this.page.Width * this.scaleFactor.Width;
        }

        /// <summary>
        /// Rebuilds both rulers with the current page and scale, used when the controller reports
        /// new separators.
        /// </summary>
        private void CreateSepartorThumbs()
        {
            if (this.Controller == null || !this.hasAppliedTemplate)
            {
                return;
            }

            this.CreateHorizontalSeparatorThumbs();
            this.CreateVerticalSeparatorThumbs();
        }

        private void TranslateHorizontalRulerContainer()
        {
            SetLeft(this.horizontalRulerContainer, this.page.X);
        }

        /// <summary>
        /// Refreshes scale and page from the controller, then lets each ruler show, hide, build or
        /// reposition itself.
        /// </summary>
        private void GetPageSizeAndPosition()
        {
            if (!this.hasAppliedTemplate || this.Controller == null)
            {
                return;
            }

            this.scaleFactor = this.Controller.GetScaleFactor();
            this.page = this.Controller.GetPageSizeAndPosition();

            this.UpdateHorizontalRulerContainerSizeAndPosition();
            this.UpdateVerticalRulerContainerSizeAndPosition();
        }

        /// <summary>
        /// Returns every child to the pool before emptying the canvas, so later CreateObject calls
        /// can reuse them.
        /// </summary>
        private void ClearChildren(Canvas canvas)
        {
            foreach (UIElement child in canvas.Children)
            {
                this.elementPool.ReleaseObject(child, ObjectPool.PoolId.GeneralPool);
            }

            canvas.Children.Clear();
        }

        /// <summary>
        /// Releases only tab stop thumbs, leaving separators and indents, so a cancelled tab drag
        /// can redraw the controller's tab stops alone.
        /// </summary>
        private void ClearTabStopThumbs()
        {
            foreach (RulerThumb thumb in this.tabStopMapping.Keys)
            {
                thumb.DragStarted -= new EventHandler<DragStartedEventArgs>(this.TabStopThumb_DragStarted);
                thumb.DragDelta -= new EventHandler<DragDeltaEventArgs>(this.TabStopThumb_DragDelta);
                thumb.DragCompleted -= new EventHandler<DragCompletedEventArgs>(this.TabStopThumb_DragCompleted);

                SetLeft(thumb, 0);//Need to do this because the RulerThumbs are created dynamically and if I doesn't set this they will be dragged with an offset.
                this.horizontalThumbsContainer.Children.Remove(thumb);
                this.elementPool.ReleaseObject(thumb, ObjectPool.PoolId.GeneralPool);
            }

            this.tabStopMapping.Clear();
        }
        /// <summary>
        /// Snaps the pointer's total travel to marker increments. Within 4 scaled DIPs of the start
        /// the thumb stays put. Beyond that, the position relative to the ruler zero is rounded to
        /// the nearest multiple of deltaThreshold times scale. Example at scale 1, step 12, zero
        /// 96, start 150 and travel 20: 170 - 96 = 74, 74 / 12 rounds to 6, giving 72 + 96 = 168.
        /// Callers subtract the current left, so a rejected move leaves the thumb where it is while
        /// the travel keeps growing.
        /// </summary>
        private double GetPositionSnappedToMarkers(DragDeltaEventArgs e, Orientation orientation)
        {
            double marginMark = 0;
            double scale = 0;
            if (orientation == System.Windows.Forms.Orientation.Horizontal)
            {
                if (this.flowDirection != this.textFlowDirection)
                {
                    marginMark = GetLeft(this.sortedHorizontalSeparators.LastOrDefault());
                }
                else
                {
                    marginMark = GetLeft(this.sortedHorizontalSeparators.FirstOrDefault());
                }

                this.acumulatedDelta += e.HorizontalChange;
                scale = this.scaleFactor.Width;
            }
            else
            {
                marginMark = GetTop(this.sortedVerticalSeparators.FirstOrDefault());

                this.acumulatedDelta += e.VerticalChange;
                scale = this.scaleFactor.Height;
            }

            double position = this.startPosition + this.acumulatedDelta;
            double threshold = deltaThreshold * scale;
            if (Math.Abs(position - this.startPosition) < 4 * scale)
            {
                return this.startPosition;
            }
            position -= marginMark;
            return Math.Round(position / threshold) * threshold + marginMark;

        }

        /// <summary>
        /// Same computation as the overload without a thumb, used by separator drags; mirrored text
        /// takes its zero from the last horizontal separator.
        /// </summary>
        private double GetPositionSnappedToMarkers(Thumb thumb, DragDeltaEventArgs e, Orientation orientation)
        {
            double marginMark = 0;
            double scale = 0;
            if (orientation == System.Windows.Forms.Orientation.Horizontal)
            {
                if (this.flowDirection != this.textFlowDirection)
                {
                    marginMark = GetLeft(this.sortedHorizontalSeparators.LastOrDefault());
                }
                else
                {
                    marginMark = GetLeft(this.sortedHorizontalSeparators.FirstOrDefault());
                }

                this.acumulatedDelta += e.HorizontalChange;
                scale = this.scaleFactor.Width;
            }
            else
            {
                marginMark = GetTop(this.sortedVerticalSeparators.FirstOrDefault());

                this.acumulatedDelta += e.VerticalChange;
                scale = this.scaleFactor.Height;
            }

            double position = this.startPosition + this.acumulatedDelta;
            double threshold = deltaThreshold * scale;
            if (Math.Abs(position - this.startPosition) < 4 * scale)
            {
                return this.startPosition;
            }
            position -= marginMark;
            return Math.Round(position / threshold) * threshold + marginMark;

        }

        /// <summary>
        /// Listens for page geometry changes and separator changes so the rulers follow the
        /// document.
        /// </summary>
        private void AttachEvents(IDocumentRulerController controller)
        {
            if (controller == null)
            {
                return;
            }

            controller.PageChanged += new EventHandler<System.EventArgs>(Controller_PageChanged);
            controller.SeparatorsChanged += new EventHandler<System.EventArgs>(Controller_SeparatorsChanged);
        }

        /// <summary>
        /// Null-safe counterpart used when the controller is replaced.
        /// </summary>
        private void DeattachEvents(IDocumentRulerController Controller)
        {
            if (Controller == null)
            {
                return;
            }
            Controller.PageChanged -= new EventHandler<System.EventArgs>(Controller_PageChanged);
            Controller.SeparatorsChanged -= new EventHandler<System.EventArgs>(Controller_SeparatorsChanged);
        }

        /// <summary>
        /// Places the dashed guide line through the thumb. For horizontal thumbs it is a vertical
        /// line from the bottom of the horizontal ruler to the element's height less that ruler
        /// height. Its X is the thumb position, measured from the right edge in right-to-left
        /// layout, plus the content's left padding, page.X and the vertical ruler width. For
        /// vertical thumbs it is a full-width line at the thumb top plus page.Y and the content's
        /// top padding.
        /// </summary>
        private void UpdateMarkLine(UIElement thumb, Orientation orientation)
        {
            double position;
            if (orientation == Orientation.Vertical)
            {
                markLine.Y1 = this.horizontalRulerHeight;
                markLine.Y2 = this.ActualHeight - this.horizontalRulerHeight;

                if (this.flowDirection == FlowDirection.RightToLeft)
                {
                    position = GetRight(thumb);
                }
                else
                {
                    position = GetLeft(thumb);
                }
                position += ((FrameworkElement)this.Content).Padding.Left;

                markLine.X2 = markLine.X1 = position + this.page.X + this.verticalRulerWidth;
            }
            else
            {
                markLine.X1 = 0;
                markLine.X2 = this.ActualWidth;

                position = GetTop(thumb) + this.page.Y + ((FrameworkElement)this.Content).Padding.Top;

                markLine.Y2 = markLine.Y1 = position;
            }
        }

        /// <summary>
        /// Shows a faint copy of the dragged thumb at its starting place. Tab stops reuse one
        /// marker, given the matching glyph and shift. Dragging the left indent shows all three
        /// left-side copies because they move together; dragging the hanging indent shows it with
        /// the left indent. The right indent reuses the indent marker.
        /// </summary>
        private void ShowRulerThumbMarker(RulerThumb indent)
        {
            this.tabStopMarker.RenderTransform = null;

            switch (indent.RulerThumbType)
            {
                case RulerThumbType.LeftTabStop:
                    SetLeft(this.tabStopMarker, GetLeft(indent));
                    this.tabStopMarker.RulerThumbType = indent.RulerThumbType;
                    this.tabStopMarker.RenderTransform = new TranslateTransform()
                    {
                        X = 3
                    };
                    this.horizontalThumbsContainer.Children.Add(this.tabStopMarker);
                break;
                case RulerThumbType.CenterTabStop:
                case RulerThumbType.DecimalTabStop:
                    SetLeft(this.tabStopMarker, GetLeft(indent));
                    this.tabStopMarker.RulerThumbType = indent.RulerThumbType;
                    this.horizontalThumbsContainer.Children.Add(this.tabStopMarker);
                break;
                case RulerThumbType.RightTabStop:
                    SetLeft(this.tabStopMarker, GetLeft(indent));
                    this.tabStopMarker.RulerThumbType = indent.RulerThumbType;
                    this.tabStopMarker.RenderTransform = new TranslateTransform()
                    {
                        X = -3
                    };
                    this.horizontalThumbsContainer.Children.Add(this.tabStopMarker);
                break;
                default:
                    if (indent == this.firstLineIndentThumb)
                    {
                        SetLeft(this.firstLineIndentMarker, GetLeft(this.firstLineIndentThumb));
                        this.horizontalThumbsContainer.Children.Add(this.firstLineIndentMarker);
                    }
                    else if (indent == this.rightIndentThumb)
                    {
                        SetLeft(this.indentMarker, GetLeft(this.rightIndentThumb));
                        this.horizontalThumbsContainer.Children.Add(this.indentMarker);
                    }
                    else if (indent == this.hangingIndentThumb)
                    {
                        SetLeft(this.indentMarker, GetLeft(this.hangingIndentThumb));
                        SetLeft(this.leftIndentMarker, GetLeft(this.leftIndentThumb));
                        this.horizontalThumbsContainer.Children.Add(this.indentMarker);
                        this.horizontalThumbsContainer.Children.Add(this.leftIndentMarker);
                    }
                    else if (indent == this.leftIndentThumb)
                    {
                        SetLeft(this.firstLineIndentMarker, GetLeft(this.firstLineIndentThumb));
                        SetLeft(this.indentMarker, GetLeft(this.hangingIndentThumb));
                        SetLeft(this.leftIndentMarker, GetLeft(this.leftIndentThumb));
                        this.horizontalThumbsContainer.Children.Add(this.firstLineIndentMarker);
                        this.horizontalThumbsContainer.Children.Add(this.indentMarker);
                        this.horizontalThumbsContainer.Children.Add(this.leftIndentMarker);
                    }
                break;

            }
        }

        /// <summary>
        /// The Contains checks let it run after any drag, whichever markers were shown.
        /// </summary>
        private void HideIndentMarker()
        {
            if (this.horizontalThumbsContainer.Children.Contains(this.tabStopMarker))
            {
                this.horizontalThumbsContainer.Children.Remove(this.tabStopMarker);
            }
            if (this.horizontalThumbsContainer.Children.Contains(this.firstLineIndentMarker))
            {
                this.horizontalThumbsContainer.Children.Remove(this.firstLineIndentMarker);
            }
            if (this.horizontalThumbsContainer.Children.Contains(this.indentMarker))
            {
                this.horizontalThumbsContainer.Children.Remove(this.indentMarker);
            }
            if (this.horizontalThumbsContainer.Children.Contains(this.leftIndentMarker))
            {
                this.horizontalThumbsContainer.Children.Remove(this.leftIndentMarker);
            }
        }

        /// <summary>
        /// Sets Enabled once from the current IsReadOnly value; later changes are pushed by
        /// OnPropertyChanging.
        /// </summary>
        private void SetHitTestVisibleBinding(FrameworkElement thumb)
        {
            thumb.Enabled = !this.IsReadOnly;
        }

        /// <summary>
        /// Runs before the new value is stored, so it reads args.NewValue. It switches every Thumb
        /// and RulerThumb in the element tree to match.
        /// </summary>
        protected override void OnPropertyChanging(RadPropertyChangingEventArgs args)
        {
            base.OnPropertyChanging(args);

            if (args.Property == DocumentRulerElement.IsReadOnlyProperty)
            {
                foreach (FrameworkElement thumb in this.GetDescendants(x => x is Thumb || x is RulerThumb, TreeTraversalMode.BreadthFirst))
                {
                    thumb.Enabled = !(bool)args.NewValue;
                }
            }
        }

        #endregion

        /// <summary>
        /// Called when the controller changes and at the end of OnApplyTemplate. It does nothing
        /// until both are available, then refreshes geometry and rebuilds both rulers.
        /// </summary>
        private void Initialize()
        {
            if (!this.hasAppliedTemplate || this.Controller == null)
            {
                return;
            }

            this.scaleFactor = this.Controller.GetScaleFactor();
            this.page = this.Controller.GetPageSizeAndPosition();

            this.CreateHorizontalSeparatorThumbs();
            this.CreateVerticalSeparatorThumbs();
        }

        private void UpdateRulerUI()
        {
            this.UpdateHorizontalUI();
            this.UpdateVerticalUI();
        }

        /// <summary>
        /// Recomputes the snap step for the new unit and redraws ticks, default tabs and margin
        /// strips without touching thumbs.
        /// </summary>
        private void MeasurementUnitChanged(UnitTypes type)
        {
            double horizontalIncrement = MarkersGenerationInfos.GetMarkersGenerationInfo(type).Increment;
            this.deltaThreshold = Unit.UnitToDip(horizontalIncrement, MeasurementUnit);
            this.UpdateRulerUI();
        }

        #endregion

        #region Events

        /// <summary>
        /// True when the pointer is above or below the thumb strip, which marks a dragged tab stop
        /// for removal.
        /// </summary>
        private bool ShouldDeattachTabStop()
        {
            return (this.mousePosition.Y < 0 || this.mousePosition.Y > this.horizontalThumbsContainer.ActualHeight);
        }

        /// <summary>
        /// Cycles the selector through left, center, right and decimal tab stops, then first-line
        /// indent, left indent and back. Any other type restarts at left tab stop.
        /// </summary>
        private RulerThumbType NextRulerThumbType(RulerThumbType type)
        {
            switch (type)
            {
                case RulerThumbType.LeftTabStop:
                    return RulerThumbType.CenterTabStop;
                case RulerThumbType.CenterTabStop:
                    return RulerThumbType.RightTabStop;
                case RulerThumbType.RightTabStop:
                    return RulerThumbType.DecimalTabStop;
                case RulerThumbType.DecimalTabStop:
                    return RulerThumbType.FirstLineIndent;
                case RulerThumbType.FirstLineIndent:
                    return RulerThumbType.LeftIndent;
                case RulerThumbType.LeftIndent:
                    return RulerThumbType.LeftTabStop;
                default:
                    return RulerThumbType.LeftTabStop;
            }
        }

        /// <summary>
        /// Drops the thumb from the mapping and the canvas. The controller is told only when the
        /// tab stop existed before this drag, because a tab stop created by the current click was
        /// never added to it.
        /// </summary>
        private void RemoveTabStop(RulerThumb tabStop)
        {
            TabStopInfo info = this.tabStopMapping[tabStop];
            this.tabStopMapping.Remove(tabStop);

            this.horizontalThumbsContainer.Children.Remove(tabStop);

            if (this.createdTabStop != info)
            {
                this.Controller.RemoveTabStop(info);
            }
        }

        /// <summary>
        /// Distance between the paragraph's bounding separators in document units; the absolute
        /// value makes it hold for mirrored layouts too.
        /// </summary>
        private double GetParagraphWidth()
        {
            return Math.Abs(GetLeft(this.rightActiveSeparator) - GetLeft(this.leftActiveSeparator)) / this.scaleFactor.Width;
        }

        /// <summary>
        /// After arranging, each canvas is clipped to its own size so thumbs and markers placed
        /// past the edge are not drawn outside the ruler.
        /// </summary>
        protected override System.Drawing.SizeF ArrangeOverride(System.Drawing.SizeF finalSize)
        {
            System.Drawing.SizeF result = base.ArrangeOverride(finalSize);

            if (this.horizontalCanvas != null)
            {
                this.horizontalCanvas.Clip = new RectangleGeometry()
                {
                    Rect = new System.Drawing.RectangleF(0, 0, (float)horizontalCanvas.ActualWidth, (float)horizontalCanvas.ActualHeight)
                };
            }

            if (this.verticalCanvas != null)
            {
                this.verticalCanvas.Clip = new RectangleGeometry()
                {
                    Rect = new System.Drawing.RectangleF(0, 0, (float)verticalCanvas.ActualWidth, (float)verticalCanvas.ActualHeight)
                };
            }

            return result;
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// Tracks the pointer relative to the thumb strip for the tab stop removal test.
        /// </summary>
        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            this.mousePosition = e.GetPosition(this.horizontalThumbsContainer);
        }

        /// <summary>
        /// Builds the whole visual tree in code: a border, a padded content panel holding both
        /// ruler canvases, the mark line and the tab-type box. Margin strips are inserted at index
        /// 0 so they lie beneath markers and thumbs. Indent thumbs and faint markers are created
        /// here, the markers being removed again until a drag shows them. Setting
        /// hasAppliedTemplate before Initialize is what lets the first build run.
        /// </summary>
        public override void OnApplyTemplate()
        {
            base.OnApplyTemplate();

            Rectangle border = new Rectangle();
            border.Padding = new System.Windows.Forms.Padding(0, 0, 1, 1);
            border.Stroke = new System.Drawing.SolidBrush(System.Drawing.Color.DarkGray);
            border.ZIndex = 1;
            this.Children.Add(border);
            FrameworkElement content = new FrameworkElement();
            content.Padding = new System.Windows.Forms.Padding(5, 5, 1, 1);
            content.BackColor = System.Drawing.SystemColors.Control;
            this.Content = content;

            this.horizontalCanvas = new Canvas();
            this.horizontalCanvas.AutomationID = "HorizontalCanvas";
            content.Children.Add(this.horizontalCanvas);

            this.verticalCanvas = new Canvas();
            this.verticalCanvas .AutomationID = "VerticalCanvas";
            content.Children.Add(this.verticalCanvas);

            this.markLine = new Line();
            this.markLine.Stroke = new System.Drawing.SolidBrush(System.Drawing.Color.DarkGray);
            this.markLine.StrokeDashArray = new DoubleCollection() { 1, 1, 1, 1, 1, 3 };
            this.markLine.StrokeThickness = 2;
            this.markLine.TopMost = true;
            this.markLine.Visibility = ElementVisibility.Collapsed;
            content.Children.Add(this.markLine);

            this.horizontalRulerContainer = new FrameworkElement();
            this.horizontalRulerContainer.Height = this.horizontalRulerHeight;
            this.horizontalRulerContainer.ShouldHandleMouseInput = true;
            this.horizontalCanvas.Children.Add(this.horizontalRulerContainer);

            this.horizontalMarkersContainer = new Canvas();
            this.horizontalRulerContainer.Children.Add(this.horizontalMarkersContainer);

            this.horizontalThumbsContainer = new Canvas();
            this.horizontalRulerContainer.Children.Add(this.horizontalThumbsContainer);

            this.horizontalThumbBackgroundsContainer = new Canvas();
            this.horizontalRulerContainer.Children.Add(this.horizontalThumbBackgroundsContainer);

            this.tabStopMarkersContainer = new Canvas();
            this.tabStopMarkersContainer.Margin = new System.Windows.Forms.Padding(0, this.markersContainerThickness, 0, 0);
            this.horizontalRulerContainer.Children.Add(this.tabStopMarkersContainer);

            Canvas canvas = new Canvas();

            this.leftMarginBackground = new Rectangle();
            this.leftMarginBackground.Background = new System.Drawing.SolidBrush(System.Drawing.SystemColors.Control);
            this.leftMarginBackground.Stroke = new System.Drawing.SolidBrush(System.Drawing.SystemColors.ActiveBorder);
            this.leftMarginBackground.Height = this.markersContainerThickness;
            this.leftMarginBackground.ZIndex = 1;
            canvas.Children.Add(this.leftMarginBackground);

            this.rightMarginBackground = new Rectangle();
            this.rightMarginBackground.Background = new System.Drawing.SolidBrush(System.Drawing.SystemColors.Control);
            this.rightMarginBackground.Stroke = new System.Drawing.SolidBrush(System.Drawing.SystemColors.ActiveBorder);
            this.rightMarginBackground.Height = this.markersContainerThickness;
            this.rightMarginBackground.ZIndex = 1;
            canvas.Children.Add(this.rightMarginBackground);

            this.pageHorizontalBackground = new Rectangle();
            this.pageHorizontalBackground.Background = new System.Drawing.SolidBrush(System.Drawing.Color.White);
            this.pageHorizontalBackground.Height = this.markersContainerThickness;
            canvas.Children.Add(this.pageHorizontalBackground);
            this.horizontalRulerContainer.Children.Insert(0, canvas);
            this.verticalRulerContainer = new FrameworkElement();
            this.verticalRulerContainer.Width = this.verticalRulerWidth;
            this.verticalCanvas.Children.Add(this.verticalRulerContainer);

            this.verticalMarkersContainer = new Canvas();
            this.verticalRulerContainer.Children.Add(this.verticalMarkersContainer);

            this.verticalThumbsContainer = new Canvas();
            this.verticalRulerContainer.Children.Add(this.verticalThumbsContainer);

            this.verticalThumbBackgroundsContainer = new Canvas();
            this.verticalRulerContainer.Children.Add(this.verticalThumbBackgroundsContainer);

            canvas = new Canvas();

            this.topMarginBackground = new Rectangle();
            this.topMarginBackground.Background = new System.Drawing.SolidBrush(System.Drawing.SystemColors.Control);
            this.topMarginBackground.Stroke = new System.Drawing.SolidBrush(System.Drawing.SystemColors.ActiveBorder);
            this.topMarginBackground.ZIndex = 1;
            this.topMarginBackground.Width = this.markersContainerThickness;
            canvas.Children.Add(this.topMarginBackground);

            this.bottomMarginBackground = new Rectangle();
            this.bottomMarginBackground.Background = new System.Drawing.SolidBrush(System.Drawing.SystemColors.Control);
            this.bottomMarginBackground.Stroke = new System.Drawing.SolidBrush(System.Drawing.SystemColors.ActiveBorder);
            this.bottomMarginBackground.ZIndex = 1;
            this.bottomMarginBackground.Width = this.markersContainerThickness;
            canvas.Children.Add(this.bottomMarginBackground);

            this.pageVerticalBackground = new Rectangle();
            this.pageVerticalBackground.Background = new System.Drawing.SolidBrush(System.Drawing.Color.White);
            this.pageVerticalBackground.Width = this.markersContainerThickness;
            canvas.Children.Add(this.pageVerticalBackground);
            this.verticalRulerContainer.Children.Insert(0, canvas);

            this.firstLineIndentThumb = new RulerThumb(RulerThumbType.FirstLineIndent);
            this.firstLineIndentThumb.Margin = new System.Windows.Forms.Padding(-4, 0, 0, 0);
            this.horizontalThumbsContainer.Children.Add(this.firstLineIndentThumb);

            this.leftIndentThumb = new RulerThumb(RulerThumbType.LeftIndent);
            this.leftIndentThumb.ThumbSize = new System.Drawing.SizeF(8, 5);
            this.leftIndentThumb.Margin = new System.Windows.Forms.Padding(-4, 14, 0, 0);
            this.horizontalThumbsContainer.Children.Add(this.leftIndentThumb);

            this.rightIndentThumb = new RulerThumb(RulerThumbType.RightIndent);
            this.rightIndentThumb.Margin = new System.Windows.Forms.Padding(-4, 7, 0, 0);
            this.horizontalThumbsContainer.Children.Add(this.rightIndentThumb);

            this.hangingIndentThumb = new RulerThumb(RulerThumbType.Indent);
            this.hangingIndentThumb.Margin = new System.Windows.Forms.Padding(-4, 7, 0, 0);
            this.horizontalThumbsContainer.Children.Add(this.hangingIndentThumb);

            this.tabStopMarker = new RulerThumb();
            this.tabStopMarker.Opacity = 0.5;
            this.tabStopMarker.Margin = new System.Windows.Forms.Padding(-4, 6, 0, 0);
            this.horizontalThumbsContainer.Children.Add(this.tabStopMarker);

            this.firstLineIndentMarker = new RulerThumb(RulerThumbType.FirstLineIndent);
            this.firstLineIndentMarker.Margin = new System.Windows.Forms.Padding(-4, 0, 0, 0);
            this.firstLineIndentMarker.Opacity = 0.5;
            this.horizontalThumbsContainer.Children.Add(this.firstLineIndentMarker);

            this.indentMarker = new RulerThumb(RulerThumbType.Indent);
            this.indentMarker.Opacity = 0.5;
            this.indentMarker.Margin = new System.Windows.Forms.Padding(-4, 7, 0, 0);
            this.horizontalThumbsContainer.Children.Add(this.indentMarker);

            this.leftIndentMarker = new RulerThumb(RulerThumbType.LeftIndent);
            this.leftIndentMarker.ThumbSize = new System.Drawing.SizeF(8, 5);
            this.leftIndentMarker.Margin = new System.Windows.Forms.Padding(-4, 14, 0, 0);
            this.leftIndentMarker.Opacity = 0.5;
            this.horizontalThumbsContainer.Children.Add(this.leftIndentMarker);

            this.changeTabStop = new Rectangle();
            this.changeTabStop.Width = this.markersContainerThickness;
            this.changeTabStop.Height = this.markersContainerThickness;
            this.changeTabStop.Stroke = new System.Drawing.SolidBrush(System.Drawing.SystemColors.ActiveBorder);
            this.changeTabStop.Background = System.Drawing.Brushes.White;
            this.changeTabStop.ShouldHandleMouseInput = true;
            content.Children.Add(this.changeTabStop);

            this.thumbTypeSelector = new RulerThumb();
            this.thumbTypeSelector.Alignment = System.Drawing.ContentAlignment.MiddleCenter;
            this.changeTabStop.Children.Add(this.thumbTypeSelector);
            this.thumbTypeSelector.RulerThumbType = this.DefaultRulerThumbType;
            this.thumbTypeSelector.ShouldHandleMouseInput = false;

            this.changeTabStop.MouseLeftButtonDown += new EventHandler<MouseButtonEventArgs>(this.ChangeTabStop_MouseLeftButtonDown);

            this.SetHitTestVisibleBinding(this.firstLineIndentThumb);
            this.SetHitTestVisibleBinding(this.rightIndentThumb);
            this.SetHitTestVisibleBinding(this.hangingIndentThumb);

            this.horizontalThumbsContainer.Children.Remove(this.indentMarker);
            this.horizontalThumbsContainer.Children.Remove(this.firstLineIndentMarker);
            this.horizontalThumbsContainer.Children.Remove(this.tabStopMarker);
            this.horizontalThumbsContainer.Children.Remove(this.leftIndentMarker);

            this.firstLineIndentThumb.DragStarted += new EventHandler<DragStartedEventArgs>(this.Indent_DragStarted);
            this.leftIndentThumb.DragStarted += new EventHandler<DragStartedEventArgs>(this.Indent_DragStarted);
            this.rightIndentThumb.DragStarted += new EventHandler<DragStartedEventArgs>(this.Indent_DragStarted);
            this.hangingIndentThumb.DragStarted += new EventHandler<DragStartedEventArgs>(this.Indent_DragStarted);

            this.firstLineIndentThumb.DragDelta += new EventHandler<DragDeltaEventArgs>(this.Indent_DragDelta);
            this.leftIndentThumb.DragDelta += new EventHandler<DragDeltaEventArgs>(this.Indent_DragDelta);
            this.rightIndentThumb.DragDelta += new EventHandler<DragDeltaEventArgs>(this.Indent_DragDelta);
            this.hangingIndentThumb.DragDelta += new EventHandler<DragDeltaEventArgs>(this.Indent_DragDelta);

            this.firstLineIndentThumb.DragCompleted += new EventHandler<DragCompletedEventArgs>(this.FirstLineIndent_DragCompleted);
            this.hangingIndentThumb.DragCompleted += new EventHandler<DragCompletedEventArgs>(this.HangingIndent_DragCompleted);
            this.rightIndentThumb.DragCompleted += new EventHandler<DragCompletedEventArgs>(this.RightIndent_DragCompleted);
            this.leftIndentThumb.DragCompleted += new EventHandler<DragCompletedEventArgs>(this.LeftIndent_DragCompleted);

            this.horizontalRulerContainer.MouseLeftButtonDown += new EventHandler<MouseButtonEventArgs>(horizontalThumbsContainer_MouseLeftButtonDown);

            this.SetHitTestVisibleBinding(this.horizontalRulerContainer);

            this.hasAppliedTemplate = true;
            this.Initialize();
        }

        /// <summary>
        /// Separators changed in the document, so both rulers are rebuilt and the editor repainted.
        /// </summary>
        private void Controller_SeparatorsChanged(object sender, System.EventArgs e)
        {
            this.CreateSepartorThumbs();
            this.InvalidateControls();
        }

        /// <summary>
        /// Page size, position or zoom changed, so geometry is refreshed and the rulers rebuilt or
        /// repositioned.
        /// </summary>
        private void Controller_PageChanged(object sender, System.EventArgs e)
        {
            this.GetPageSizeAndPosition();
            this.InvalidateControls();
        }

        #region Indent

        /// <summary>
        /// Starts an indent drag by recording the start position for snapping, resetting the
        /// travel, and showing the guide line and the faint copies.
        /// </summary>
        private void Indent_DragStarted(object sender, DragStartedEventArgs e)
        {
            RulerThumb indentThumb = sender as RulerThumb;
            this.rulerThumbDragged = indentThumb;

            this.startPosition = GetLeft(indentThumb);
            this.acumulatedDelta = 0;

            this.markLine.Visibility = ElementVisibility.Visible;

            this.UpdateMarkLine(indentThumb, Orientation.Vertical);
            this.ShowRulerThumbMarker(indentThumb);
        }

        /// <summary>
        /// Starts a separator drag; the snapping state is reset the same way.
        /// </summary>
        private void HorizontalThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            Thumb thumb = sender as Thumb;
            this.thumbDragged = thumb;

            this.acumulatedDelta = 0;
            this.startPosition = GetLeft(thumb);

            this.markLine.Visibility = ElementVisibility.Visible;
            this.UpdateMarkLine(thumb, Orientation.Vertical);
        }

        /// <summary>
        /// Vertical counterpart using the thumb's top.
        /// </summary>
        private void VerticalThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            Thumb thumb = sender as Thumb;
            this.thumbDragged = thumb;

            this.acumulatedDelta = 0;
            this.startPosition = GetTop(thumb);

            this.markLine.Visibility = ElementVisibility.Visible;
            this.UpdateMarkLine(thumb, Orientation.Horizontal);
        }

        /// <summary>
        /// A cancelled drag reloads all indents from the controller. Otherwise both first-line and
        /// hanging indents are read back, because dragging the left indent moved both thumbs.
        /// </summary>
        private void LeftIndent_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            if (e.Canceled)
            {
                this.LoadIndentThumbsPosition();
                this.rulerThumbDragged = null;
            }
            else
            {
                this.firstLineIndent = this.GetIndent(this.firstLineIndentThumb);
                this.hangingIndent = this.GetIndent(this.hangingIndentThumb);
                this.Controller.SetSeparatorFirstLineIndentAndHangingIndent(this.firstLineIndent, this.hangingIndent);
            }

            this.markLine.Visibility = ElementVisibility.Collapsed;
            this.HideIndentMarker();
            this.InvalidateControls();
        }

        /// <summary>
        /// Reads the right indent back from its thumb relative to the right active separator and
        /// sends it to the controller.
        /// </summary>
        private void RightIndent_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            if (e.Canceled)
            {
                this.LoadIndentThumbsPosition();
                this.rulerThumbDragged = null;
            }
            else
            {
                this.rightIndent = this.GetIndent(this.rightIndentThumb);
                this.Controller.SetSeparatorRightIndent(this.rightIndent);
            }

            this.markLine.Visibility = ElementVisibility.Collapsed;
            this.HideIndentMarker();
            this.InvalidateControls();
        }

        /// <summary>
        /// Sends only the hanging indent; the left indent thumb that moved with it has no value of
        /// its own.
        /// </summary>
        private void HangingIndent_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            if (e.Canceled)
            {
                this.LoadIndentThumbsPosition();
                this.rulerThumbDragged = null;
            }
            else
            {
                this.hangingIndent = this.GetIndent(this.hangingIndentThumb);
                this.Controller.SetSeparatorHangingIndent(this.hangingIndent);
            }

            this.markLine.Visibility = ElementVisibility.Collapsed;
            this.HideIndentMarker();
            this.InvalidateControls();
        }

        /// <summary>
        /// Sends only the first-line indent, which moves alone.
        /// </summary>
        private void FirstLineIndent_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            if (e.Canceled)
            {
                this.LoadIndentThumbsPosition();
                this.rulerThumbDragged = null;
            }
            else
            {
                this.firstLineIndent = this.GetIndent(this.firstLineIndentThumb);
                this.Controller.SetSeparatorFirstLineIndent(this.firstLineIndent);
            }

            this.markLine.Visibility = ElementVisibility.Collapsed;
            this.HideIndentMarker();
            this.InvalidateControls();
        }

        #endregion

        #region Separator

        /// <summary>
        /// A cancelled drag rebuilds the ruler from the controller. Otherwise only the dragged
        /// separator's offset is written back: later separators moved by the same amount keep their
        /// offset from their predecessor, and an anchored right margin keeps its distance from the
        /// page edge.
        /// </summary>
        private void HorizontalSeparator_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            Thumb thumb = sender as Thumb;

            if (thumb == null)
            {
                return;
            }

            if (e.Canceled)
            {
                this.CreateHorizontalSeparatorThumbs();
                this.thumbDragged = null;
            }
            else
            {
                double offset = this.GetHorizontalOffset(thumb);
                this.horizontalMapping[thumb].Offset = offset;
                this.Controller.SetSeparatorOffset(this.horizontalMapping[thumb], offset);
            }

            this.markLine.Visibility = ElementVisibility.Collapsed;
            this.InvalidateControls();
        }

        /// <summary>
        /// Vertical counterpart: on cancel it rebuilds from the controller; otherwise it stores and
        /// sends the dragged separator's offset.
        /// </summary>
        private void VerticalSeparator_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            Thumb thumb = sender as Thumb;
            if (thumb == null)
            {
                return;
            }

            if (e.Canceled)
            {
                this.CreateVerticalSeparatorThumbs();
                this.thumbDragged = null;
            }
            else
            {
                double offset = this.GetVerticalOffset(thumb);
                this.verticalMapping[thumb].Offset = offset;
                this.Controller.SetSeparatorOffset(this.verticalMapping[thumb], offset);
            }

            this.markLine.Visibility = ElementVisibility.Collapsed;
            this.InvalidateControls();
        }

        #endregion

        #region Indent

        /// <summary>
        /// Snaps, validates and applies an indent move. Dragging the left indent carries first-line
        /// and hanging indents along, and dragging the hanging indent carries the left indent.
        /// First-line and right indents move alone.
        /// </summary>
        private void Indent_DragDelta(object sender, DragDeltaEventArgs e)
        {
            RulerThumb indentThumb = sender as RulerThumb;
            if (indentThumb == null)
            {
                return;
            }
            double offset = GetPositionSnappedToMarkers(e, Orientation.Horizontal);
            double horizontalChange = offset - GetLeft(indentThumb);

            if (horizontalChange != 0 && this.IsValidIndentDrag(indentThumb, horizontalChange))
            {
                SetLeft(indentThumb, offset);
                if (indentThumb == this.leftIndentThumb)
                {
                    SetLeft(this.firstLineIndentThumb, GetLeft(this.firstLineIndentThumb) + horizontalChange);
                    SetLeft(this.hangingIndentThumb, GetLeft(this.hangingIndentThumb) + horizontalChange);
                }
                else if (indentThumb == this.hangingIndentThumb)
                {
                    SetLeft(this.leftIndentThumb, GetLeft(this.leftIndentThumb) + horizontalChange);
                }

                this.UpdateMarkLine(indentThumb, Orientation.Vertical);
            }
        }

        /// <summary>
        /// Separator drags snap the pointer travel, then apply the cascading move only when
        /// IsValidHorizontalDrag accepts the change.
        /// </summary>
        private void HorizontalThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            Thumb thumb = sender as Thumb;
            if (thumb == null)
            {
                return;
            }

            double offset = GetPositionSnappedToMarkers(thumb, e, Orientation.Horizontal);
            double horizontalChange = offset - GetLeft(thumb);

            if (horizontalChange != 0 && this.IsValidHorizontalDrag(thumb, horizontalChange))
            {
                this.UpdateHorizontalThumbsPosition(thumb, horizontalChange);
            }
        }

        /// <summary>
        /// The local named horizontalChange holds the vertical change here.
        /// </summary>
        private void VerticalSeparator_DragDelta(object sender, DragDeltaEventArgs e)
        {
            Thumb thumb = sender as Thumb;
            if (thumb == null)
            {
                return;
            }
            double offset = GetPositionSnappedToMarkers(thumb, e, Orientation.Vertical);
            double horizontalChange = offset - GetTop(thumb);

            if (horizontalChange != 0 && this.IsValidVerticalDrag(thumb, horizontalChange))
            {
                this.UpdateVerticalThumbsPosition(thumb, horizontalChange);
            }
        }

        #endregion

        /// <summary>
        /// Clicking the corner box cycles the type used for the next click on the ruler.
        /// </summary>
        private void ChangeTabStop_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {
            this.thumbTypeSelector.RulerThumbType = this.NextRulerThumbType(this.thumbTypeSelector.RulerThumbType);
        }

        #region Tab Stop

        /// <summary>
        /// Starts a tab stop drag with the same snapping reset, guide line and faint copy as
        /// indents.
        /// </summary>
        private void TabStopThumb_DragStarted(object sender, DragStartedEventArgs e)
        {
            RulerThumb tabStop = (RulerThumb)sender;
            this.rulerThumbDragged = tabStop;

            this.acumulatedDelta = 0;
            this.startPosition = GetLeft(tabStop);
            this.markLine.Visibility = ElementVisibility.Visible;

            this.UpdateMarkLine(tabStop, Orientation.Vertical);
            this.ShowRulerThumbMarker(tabStop);
        }

        /// <summary>
        /// Hides or restores the tab stop on every move, depending on whether the pointer left the
        /// strip, then snaps its position without any bounds check.
        /// </summary>
        private void TabStopThumb_DragDelta(object sender, DragDeltaEventArgs e)
        {
            RulerThumb tabStop = (RulerThumb)sender;

            if (this.ShouldDeattachTabStop())
            {
                this.DeattachTabStop(tabStop);
            }
            else
            {
                this.AttachTabStop(tabStop);
            }

            double offset = GetPositionSnappedToMarkers(e, Orientation.Horizontal);
            double horizontalChange = offset - GetLeft(tabStop);

            if (horizontalChange != 0)
            {
                this.UpdateTabStopThumbPosition(tabStop, horizontalChange);
            }
        }

        /// <summary>
        /// A cancelled drag redraws the controller's tab stops, which drops one just created by a
        /// click. Otherwise the snapped position is stored in the mapped info: a pointer off the
        /// strip removes the tab stop, an existing one is moved, and a new one is added. For a new
        /// tab stop the mapped info is createdTabStop itself, so the added info already carries the
        /// final position.
        /// </summary>
        private void TabStopThumb_DragCompleted(object sender, DragCompletedEventArgs e)
        {
            RulerThumb thumb = sender as RulerThumb;
            if (thumb == null)
            {
                return;
            }

            if (e.Canceled)
            {
                this.ClearTabStopThumbs();
                this.CreateTabStopThumbs();
                this.rulerThumbDragged = null;
            }
            else
            {
                double position = this.GetTabStopPosition(thumb);
                this.tabStopMapping[thumb].Position = position;
                if (this.ShouldDeattachTabStop())
                {
                    this.RemoveTabStop(thumb);
                }
                else if (this.createdTabStop == null)
                {
                    this.Controller.ChangeTabStopPosition(this.tabStopMapping[thumb], position);
                }
                else
                {
                    this.Controller.AddTabStop(this.createdTabStop);
                }
            }

            this.createdTabStop = null;
            this.markLine.Visibility = ElementVisibility.Collapsed;
            this.HideIndentMarker();
            this.InvalidateControls();
        }

        #endregion

        /// <summary>
        /// Handles a press on the horizontal ruler; presses outside the paragraph's span between
        /// its bounding separators are ignored. Depending on the selector it grabs the first-line
        /// indent, moves the left indent to the press and grabs the hanging indent, or creates a
        /// new tab stop at the press. The chosen thumb is placed at the pointer and starts dragging
        /// from there, so the same press continues as a drag.
        /// </summary>
        private void horizontalThumbsContainer_MouseLeftButtonDown(object sender, MouseButtonEventArgs e)
        {

            Point mousePos = e.GetPosition(this.horizontalThumbsContainer);
            Rect paragraphRectangle = new Rect();

            double left;
            if (this.flowDirection != this.textFlowDirection)
                left = GetLeft(this.rightActiveSeparator);
            else
                left = GetLeft(this.leftActiveSeparator);

            paragraphRectangle.X = left;
            paragraphRectangle.Y = 0;
            paragraphRectangle.Width = this.GetParagraphWidth() * this.scaleFactor.Width;
            paragraphRectangle.Height = this.horizontalThumbsContainer.ActualHeight * this.scaleFactor.Height;

            if (!paragraphRectangle.Contains(mousePos))
            {
                return;
            }

            RulerThumb indent;

            switch (this.thumbTypeSelector.RulerThumbType)
            {
                case RulerThumbType.FirstLineIndent:
                    indent = this.firstLineIndentThumb;
                    break;
                case RulerThumbType.LeftIndent:
                    indent = this.hangingIndentThumb;
                    SetLeft(this.leftIndentThumb, mousePos.X);
                    break;
                default:
                    double offset = mousePos.X - paragraphRectangle.X;

                    // The new tab stop exists only here and in tabStopMapping until its drag
                    // completes and AddTabStop sends it to the controller.
                    this.createdTabStop = new TabStopInfo()
                    {
                        Position = offset / this.scaleFactor.Width,
                        Type = GetTabStopTypeFromRulerThumbType(this.thumbTypeSelector.RulerThumbType)
                    };

                    indent = this.CreateTabStop(this.createdTabStop);
                    SetLeft(indent, mousePos.X);
                    this.tabStopMapping[indent] = this.createdTabStop;
                    this.horizontalThumbsContainer.Children.Add(indent);
                    break;
            }

            SetLeft(indent, mousePos.X);

            indent.StartDragging(mousePos);
        }

        #endregion

        #region Utility

        /// <summary>
        /// Repaints the ruler and, when one is attached, the rich text box, so committed changes
        /// show at once.
        /// </summary>
        private void InvalidateControls()
        {
            this.Invalidate();
            if (this.AssociatedRichTextBox != null)
            {
                this.AssociatedRichTextBox.Invalidate();
            }
        }

        #endregion
    }
}
