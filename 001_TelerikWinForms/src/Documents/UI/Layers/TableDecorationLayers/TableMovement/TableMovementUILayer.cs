/*
 * Shows a table move adorner when the pointer hovers over a table in the rich text editor, and
 * turns a drop of that adorner into a selection move. UpdateViewPortOverride attaches the layer on
 * first use, builds the adorner and caches hit rectangles for the visible tables. Throttled mouse
 * moves hit-test those rectangles in OnMove to show the adorner, and a timer hides it again after
 * the pointer leaves. In print layout, all layers share one TableAdornerInfo with their presenter
 * and use its ActiveLayers list and CurrentSectionLayoutBox to agree on which section owns a drag
 * in progress. ClearLayerOverride detaches everything, and the next viewport update attaches
 * again.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;
using Point = Telerik.WinControls.RichTextEditor.UI.Point;
using MouseEventArgs = System.Windows.Forms.MouseEventArgs;
using Padding = System.Windows.Forms.Padding;

namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableMovement
{
    /// <summary>
    /// Represents the ui layer used for displaying table border and adorner when the mouse is over an table layout box.
    /// </summary>
    public class TableMovementUILayer : UIElementsLayer
    {
        /// <summary>
        /// Margin, in layout units, added on each side of the hit rectangle of the table already
        /// showing the adorner. A 100 by 50 rectangle at (10,10) becomes 148 by 98 at (-14,-14), so
        /// the pointer can stray a little outside the table, for example toward the adorner icon
        /// placed with negative margins, without the table losing the adorner.
        /// </summary>
        private const float EXPANSION = 24;
        /// <summary>
        /// Milliseconds the adorner stays visible after the pointer leaves every table rectangle;
        /// with TICK at 500 the timer hides it on its second tick.
        /// </summary>
        private const int FADE_TIME = 1000;
        /// <summary>
        /// Timer interval in milliseconds; each tick subtracts this amount from timeLeft.
        /// </summary>
        private const int TICK = 500;

        /// <summary>
        /// Fade timer: OnMove starts it when no table is hit, and it is stopped either by
        /// DispatcherTick once timeLeft runs out or by a new hit.
        /// </summary>
        private readonly global::Telerik.WinControls.RichTextEditor.UI.DispatcherTimer dispatcher;
        /// <summary>
        /// Remaining fade time in milliseconds; each hit resets it to FADE_TIME.
        /// </summary>
        private int timeLeft;
        /// <summary>
        /// True while the adorner is shown for the table at expandedTableIndex, which turns on the
        /// EXPANSION margin for that table only.
        /// </summary>
        private bool activeExpansion;
        /// <summary>
        /// Index into activeTableLayoutBoxes and rectangles of the table that last showed the
        /// adorner.
        /// </summary>
        private int expandedTableIndex = 0;

        /// <summary>
        /// Editor this layer is attached to; while it is null, the next UpdateViewPortOverride
        /// initializes the layer again.
        /// </summary>
        private RadRichTextBox associatedRichTextBox;
        private UILayerUpdateContext context;
        private TableAdorner tableAdorner;
        /// <summary>
        /// Hit rectangles kept parallel to activeTableLayoutBoxes, so entry i belongs to box i. The
        /// array is sized for all visible table boxes, which leaves the entries past the first-box
        /// count at their default value; the hit test never reads them.
        /// </summary>
        private RectangleF[] rectangles;
        private List<TableLayoutBox> activeTableLayoutBoxes;
        /// <summary>
        /// Last pointer position, relative to the layer element.
        /// </summary>
        Point currentPoint = new Point();

        /// <summary>
        /// Throttled OnMove call that is waiting to run; it is non-null while one is scheduled.
        /// </summary>
        DelayedExecution delayedExecutuion;
        /// <summary>
        /// Set from the editor's active presenter by whichever cast succeeds; where both are
        /// checked in turn, print layout takes precedence.
        /// </summary>
        DocumentPrintLayoutPresenter printPresenter;
        DocumentWebLayoutPresenter webPresenter;

        /// <seealso cref="UILayerBase.ShouldClip"></seealso>
        public override bool ShouldClip
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableMovementUILayer"/> class.
        /// </summary>
        public TableMovementUILayer()
            : base(DefaultUILayers.TableMovementLayer)
        {
            // At construction no editor or presenter is set yet, so this only leaves the layer in
            // its cleared, detached state.
            this.ClearLayerOverride();
            this.dispatcher = new global::Telerik.WinControls.RichTextEditor.UI.DispatcherTimer();
            this.dispatcher.Interval = new TimeSpan(0, 0, 0, 0, TableMovementUILayer.TICK);
            this.timeLeft = 0;
        }

        /// <summary>
        /// Returns without subscribing when the owner is not a RadRichTextBox or selection is
        /// disabled. It reads this.context, which UpdateViewPortOverride assigns before calling it.
        /// </summary>
        void InitializeLayer(UILayerUpdateContext context)
        {
            this.associatedRichTextBox = context.Presenter.Owner as RadRichTextBox;
            if (this.associatedRichTextBox == null || !this.associatedRichTextBox.IsSelectionEnabled)
            {
                return;
            }
            this.dispatcher.Tick += this.DispatcherTick;
            this.associatedRichTextBox.MouseMove += this.MouseMove;
            this.webPresenter = this.associatedRichTextBox.ActiveEditorPresenter as DocumentWebLayoutPresenter;
            this.printPresenter = this.associatedRichTextBox.ActiveEditorPresenter as DocumentPrintLayoutPresenter;
            if (this.printPresenter != null)
            {
                this.printPresenter.TableAdornerInfo.CurrentSectionLayoutBoxChanged += this.CurrentSectionChangedHandler;
                this.printPresenter.TableAdornerInfo.DropPositionChanged += this.DropPositionChanged;
                // Registering here lets ClearLayerOverride of another layer hand a drag in
                // progress over to this one.
                this.printPresenter.TableAdornerInfo.ActiveLayers.Add(this);
                // This flag is set when the layer that owned a drag was cleared and no other layer
                // remained; this layer now takes over the drag by publishing its own section box.
                if (this.printPresenter.TableAdornerInfo.WaitngForActiveLayer)
                {
                    this.printPresenter.TableAdornerInfo.CurrentSectionLayoutBox = this.context.CurrentSectionBox;
                    this.printPresenter.TableAdornerInfo.WaitngForActiveLayer = false;
                }
            }
            else
            {
                if (this.webPresenter != null)
                {
                    {
                        this.webPresenter.TableAdornerInfo.DropPositionChanged += this.DropPositionChanged;
                    }
                }
            }
        }


        /// <summary>
        /// Creates the adorner only once, for whichever presenter is set. In print layout the icon
        /// is offset 14 units up and left, in web layout only up. With neither presenter set, no
        /// adorner is created. The adorner starts hidden and appears only after OnMove hits a
        /// table.
        /// </summary>
        void InitializeAdorner()
        {
            if (this.tableAdorner == null)
            {
                Boolean parameterSet = false;
                if (this.printPresenter != null)
                {
                    this.tableAdorner = new TableAdorner(this.printPresenter, this.context, this);
                    this.tableAdorner.adornerIcon.Margin = new Padding(-14, -14, 0, 0);
                    parameterSet = true;
                }
                else if (this.webPresenter != null)
                {
                    {
                        this.tableAdorner = new TableAdorner(this.webPresenter, this.context, this);
                        this.tableAdorner.adornerIcon.Margin = new Padding(0, -14, 0, 0);
                        parameterSet = true;
                    }
                }
                if (parameterSet)
                {
                    this.AddChild(this.tableAdorner);
                    this.tableAdorner.Hide();
                }

            }
        }

        /// <summary>
        /// Every tick when the mouse is no inside a row decrease the fade parameter until reaches 0.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void DispatcherTick(object sender, EventArgs e)
        {
            // Example: after a hit, timeLeft is 1000; the first tick leaves 500 and the second
            // leaves 0, which hides the adorner and drops the expansion.
            this.timeLeft -= TableMovementUILayer.TICK;
            if (this.timeLeft <= 0)
            {
                this.dispatcher.Stop();
                this.tableAdorner.Hide();
                this.activeExpansion = false;
            }
        }

        /// <seealso cref="UILayerBase.UpdateViewPortOverride(UILayerUpdateContext)"></seealso>
        public override void UpdateViewPortOverride(UILayerUpdateContext context)
        {
            // Stored first because InitializeLayer and the hit test in OnMove both read it.
            this.context = context;
            // Null on the first update and after ClearLayerOverride, so the layer attaches lazily
            // here.
            if (this.associatedRichTextBox == null)
            {
                this.InitializeLayer(context);
                this.InitializeAdorner();
            }
            if (!this.associatedRichTextBox.IsSelectionEnabled)
            {
                this.ClearLayerOverride();
                return;
            }

            if (context != null && this.webPresenter != null && this.tableAdorner != null)
            {
                // In web layout the icon is placed at the current table's bounds minus the view
                // offset, so it follows scrolling.
                this.tableAdorner.UpdateContext(context);
                if (this.webPresenter.TableAdornerInfo.CurrentTableBox != null)
                {
                    this.tableAdorner.rectangleIconTranslate.X = this.webPresenter.TableAdornerInfo.CurrentTableBox.BoundingRectangle.X - this.context.ViewOffset.X;
                    this.tableAdorner.rectangleIconTranslate.Y = this.webPresenter.TableAdornerInfo.CurrentTableBox.BoundingRectangle.Y - this.context.ViewOffset.Y;
                }
            }
            // The hit-test data is rebuilt on every viewport update. Only the first layout box of
            // each table is kept, so a table split over several boxes shows the adorner only over
            // its first box.
            IEnumerable<TableLayoutBox> tableLayoutBoxList = context.GetVisibleLayoutBoxes<TableLayoutBox>();
            if (tableLayoutBoxList.Any())
            {
                this.rectangles = new RectangleF[tableLayoutBoxList.Count()];
                this.activeTableLayoutBoxes = new List<TableLayoutBox>();
                int rectangleHelperIndex = 0;
                foreach (TableLayoutBox layoutBox in tableLayoutBoxList)
                {
                    if (layoutBox.IsFirstBox)
                    {
                        this.activeTableLayoutBoxes.Add(layoutBox);
                        this.rectangles[rectangleHelperIndex] = layoutBox.ControlBoundingRectangle;
                        rectangleHelperIndex++;
                    }
                }
            }
            else
            {
                // With no visible tables, OnMove skips hit-testing and never starts the fade
                // timer.
                this.rectangles = null;
                this.activeTableLayoutBoxes = null;
            }

        }

        /// <summary>
        /// Drop position changed handler.
        /// </summary>
        /// <param name="sender">the sender presenter.</param>
        /// <param name="e">argument that contains property name.</param>
        void DropPositionChanged(object sender, PropertyChangedEventArgs e)
        {
            TableAdornerInfo tableAdornerInfo = null;
            if (this.printPresenter != null)
            {
                tableAdornerInfo = this.printPresenter.TableAdornerInfo;
            }
            else if (this.webPresenter != null)
            {
                tableAdornerInfo = this.webPresenter.TableAdornerInfo;
            }

            // The move is carried out once per drop: the selection moves to the drop position, and
            // IsTableMoveCompleted is set so that later notifications for the same drop do
            // nothing.
            if (!tableAdornerInfo.IsTableMoveCompleted)
            {
                this.associatedRichTextBox.MoveSelection(tableAdornerInfo.DropPosition, true);
                tableAdornerInfo.IsTableMoveCompleted = true;
            }
        }

        /// <summary>
        /// During a drag, each print layout layer compares the shared section box with its own
        /// section. The matching layer starts the adorner drag, creating the adorner first if
        /// needed, and any other layer stops it. Outside a drag the handler does nothing.
        /// </summary>
        void CurrentSectionChangedHandler(object sender, PropertyChangedEventArgs e)
        {
            if (this.printPresenter.TableAdornerInfo.IsDragging)
            {
                if (this.printPresenter.TableAdornerInfo.CurrentSectionLayoutBox == this.context.CurrentSectionBox)
                {
                    if (this.tableAdorner == null)
                    {
                        this.InitializeAdorner();
                    }
                    this.tableAdorner.StartTableAdornerDragging();
                }
                else
                {
                    this.tableAdorner.StopTableAdornerDragging();
                }
            }

        }
        void MouseMove(object sender, MouseEventArgs e)
        {
            // Throttles hit-testing: while a delayed call is waiting, further moves are dropped,
            // and OnMove then runs with the event arguments of the move that scheduled it.
            // Clearing the field after OnMove lets the next move schedule again.
            if (this.delayedExecutuion == null)
            {
                Action action = () =>
                {
                    this.OnMove(e);
                    this.delayedExecutuion = null;
                };
                this.delayedExecutuion = new DelayedExecution(action, 100);
                this.delayedExecutuion.Execute();
            }
        }
        void OnMove(MouseEventArgs e)
        {
            if (this.associatedRichTextBox == null)
            {
                return;
            }

            // Picks the shared adorner info of the active presenter, checking print layout first.
            TableAdornerInfo tableAdornerInfo = null;
            if (this.printPresenter != null)
            {
                tableAdornerInfo = this.printPresenter.TableAdornerInfo;
            }
            else if (this.webPresenter != null)
            {
                tableAdornerInfo = this.webPresenter.TableAdornerInfo;
            }

            DocumentPosition documentPosition = this.associatedRichTextBox.ActiveEditorPresenter.GetDocumentPositionFromViewPoint(e.GetPosition(this.associatedRichTextBox));
            // Records the section box under the pointer; CurrentSectionChangedHandler compares it
            // with each layer's own section to decide where a drag continues.
            tableAdornerInfo.CurrentSectionLayoutBox = documentPosition.GetCurrentSectionBox();
            bool isTableDragging = tableAdornerInfo.IsDragging;

            // While a table drag is in progress, the presenter's mouse selection handler is
            // flagged and hover hit-testing is skipped.
            if (isTableDragging)
            {
                if (this.printPresenter != null)
                {
                    this.printPresenter.MouseSelectionHandler.isTableDragging = true;
                }
                else
                {
                    if (this.webPresenter != null)
                    {
                        this.webPresenter.MouseSelectionHandler.isTableDragging = true;
                    }
                }
                return;
            }

            if (this.rectangles != null)
            {
                // The pointer is taken relative to the layer element; the test below adds the view
                // offset to it before comparing it with the cached rectangles.
                currentPoint = e.GetPosition(this.GetLayerUIElement());
                // Walks from the last box to the first, so where rectangles overlap, the box
                // listed later wins.
                for (int i = activeTableLayoutBoxes.Count - 1; i >= 0; i--)
                {
                    var borders = rectangles[i];

                    var rect = new RectangleF();
                    rect.X = borders.X;
                    rect.Y = borders.Y;
                    rect.Width = borders.Width;
                    rect.Height = borders.Height;


                    // Only the table already showing the adorner gets the EXPANSION margin, which
                    // keeps the adorner active near that table's edges.
                    if (activeExpansion && expandedTableIndex == i)
                    {
                        rect.X -= EXPANSION;
                        rect.Y -= EXPANSION;
                        rect.Width += 2 * EXPANSION;
                        rect.Height += 2 * EXPANSION;
                    }
                    // A hit also needs a box that has not been removed and an editor that is not
                    // read-only, so read-only editors never show the adorner.
                    if (rect.Contains((float)currentPoint.X + this.context.ViewOffset.X, (float)currentPoint.Y + this.context.ViewOffset.Y) && !this.activeTableLayoutBoxes[i].IsRemoved && !associatedRichTextBox.IsReadOnly)
                    {
                        this.expandedTableIndex = i;
                        this.activeExpansion = true;
                        // Publishing the table box drives the web layout icon position in
                        // UpdateViewPortOverride. The fade is cancelled and restarts from
                        // FADE_TIME.
                        tableAdornerInfo.CurrentTableBox = this.activeTableLayoutBoxes[i];
                        this.dispatcher.Stop();
                        this.timeLeft = TableMovementUILayer.FADE_TIME;
                        this.tableAdorner.Show();
                        return;
                    }
                }
                // No table was hit, so the fade begins; if the timer is already running it keeps
                // counting instead of restarting.
                if (!this.dispatcher.IsEnabled)
                {
                    this.dispatcher.Start();
                }
            }

        }
        /// <seealso cref="UILayerBase.ClearLayerOverride"></seealso>
        protected override void ClearLayerOverride()
        {
            // Unsubscribes from the editor and the timer; the presenter subscriptions are removed
            // below.
            if (associatedRichTextBox != null)
            {
                this.associatedRichTextBox.MouseMove -= this.MouseMove;
                this.dispatcher.Tick -= this.DispatcherTick;
            }
            if (this.printPresenter != null)
            {
                this.printPresenter.TableAdornerInfo.ActiveLayers.Remove(this);
                this.printPresenter.TableAdornerInfo.DropPositionChanged -= this.DropPositionChanged;
                this.printPresenter.TableAdornerInfo.CurrentSectionLayoutBoxChanged -= this.CurrentSectionChangedHandler;
                // If a drag is in progress and this layer's section owns it, the drag passes to
                // the section of the first remaining active layer. If no layer remains,
                // WaitngForActiveLayer is set so that the next layer to initialize takes it over.
                if (this.printPresenter.TableAdornerInfo.IsDragging &&
                    this.printPresenter.TableAdornerInfo.CurrentSectionLayoutBox == this.context.CurrentSectionBox)
                {
                    if (this.printPresenter.TableAdornerInfo.ActiveLayers.Count > 0)
                    {
                        this.printPresenter.TableAdornerInfo.CurrentSectionLayoutBox = this.printPresenter.TableAdornerInfo.ActiveLayers.First().context.CurrentSectionBox;
                    }
                    else
                    {
                        this.printPresenter.TableAdornerInfo.WaitngForActiveLayer = true;
                    }
                }
            }

            if (this.webPresenter != null)
            {
                this.webPresenter.TableAdornerInfo.DropPositionChanged -= this.DropPositionChanged;
            }

            if (this.printPresenter != null || this.webPresenter != null)
            {
                this.tableAdorner.StopTableAdornerDragging();
            }
            // Leaving the editor null makes the next UpdateViewPortOverride attach again.
            this.associatedRichTextBox = null;
        }

    }
}
