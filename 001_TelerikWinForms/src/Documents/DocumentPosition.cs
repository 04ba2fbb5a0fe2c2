/*
 * Keeps a caret-like position inside a document's layout-box tree and moves it by character, word,
 * span, inline, line, paragraph, table cell, page and whole document. The position is a
 * PositionHandlerWalker: a chain of position handlers from the document box down to a leaf
 * handler. Public moves change the walker between CallOnPositionChanging and
 * CallOnPositionChanged, so the PositionChanging/PositionChanged and
 * LocationChanging/LocationChanged events pass through suspendable counters. When it listens to
 * document changes, the position subscribes to its inline box's structure events. Before a change
 * it records an anchor box ahead of it and the count of positions to that box, and afterwards it
 * counts back from the anchor. An optional validation callback is told whether the last move went
 * forward.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents
{
    /// <summary>
    /// Represents a relative document position through a <see cref="LayoutBox"/> hierarchy.
    /// The document position hierarchy is mapped to the actual layout box tree 
    /// that is stored in a <see cref="RadDocument"/>. 
    /// </summary>
    public class DocumentPosition : IComparable<DocumentPosition>, IDisposable
    {
        #region Fields

        /// <summary>
        /// Root of every walker this position builds in Reset, in MoveToPreviousInternal's start
        /// check and in the vertical navigator; copies made with the copy constructor share the
        /// same root box.
        /// </summary>
        private readonly DocumentLayoutBox documentBox;
        /// <summary>
        /// Read both outside and inside the lock, by ExecuteSyncActionIfNotDisposed and by Dispose;
        /// once it is set, every attach and detach helper does nothing.
        /// </summary>
        private bool disposed;
        /// <summary>
        /// Set from Location only when OnLocationChanged runs with changesCursorInitialLocation
        /// true. MoveUp and MoveDown pass false, so the vertical navigator keeps aiming at the same
        /// X: after a move up from X 120 lands at X 95 on a short line, the next MoveUp still aims
        /// at 120.
        /// </summary>
        private PointF lastCursorInitLocation;
        /// <summary>
        /// Holds the actual position. Many moves replace it with a new walker, either built from
        /// the document box or from another walker, instead of changing it in place.
        /// </summary>
        private PositionHandlerWalker positionHandlerWalker;
        /// <summary>
        /// The inline box whose ElementStructureChanging/ElementStructureChanged events currently
        /// carry this position's handlers, or null. It is compared by reference so the same box is
        /// never subscribed twice.
        /// </summary>
        private InlineLayoutBox attachedToInlineBox;
        /// <summary>
        /// When false and the layout boxes are created from content, SubscribeToInlineBoxEvents
        /// does nothing. It also decides whether a structure change defers LocationChanged until
        /// PresentationChanged.
        /// </summary>
        private bool trackDocumentChangeEvents;
        /// <summary>
        /// Count of positions from the current spot forward to the start of anchorToInlineBox.
        /// AnchorToNextFormattingSymbol adds to it, and RemoveAnchorFromNextFormattingSymbol
        /// subtracts from it while walking back.
        /// </summary>
        private int anchorCharactersOffset;
        /// <summary>
        /// True when the forward walk could leave the original box; the restore then steps back one
        /// inline from the anchor before it counts, because the counted positions lie before the
        /// anchor.
        /// </summary>
        private bool anchorHasMovedToNext;
        /// <summary>
        /// Box the position is rebuilt from after a structure change; its IsRemoved flag decides
        /// between a full Reset and counting back.
        /// </summary>
        private InlineLayoutBox anchorToInlineBox;
        /// <summary>
        /// The box the position stood on when it was anchored, kept only if it is an annotation
        /// marker, so that its positions can be taken out of the offset if the change removes it.
        /// </summary>
        private AnnotationMarkerLayoutBox anchoredFromMarkerBox;
        /// <summary>
        /// Set by AnchorToNextFormattingSymbol and cleared by RemoveAnchorFromNextFormattingSymbol;
        /// a remove call without a matching anchor returns at once.
        /// </summary>
        private bool isAnchoredToNextFormattingSymbol;
        /// <summary>
        /// Set when the forward walk reached the end without meeting a read-only box; the restore
        /// then resets to the document's first leaf instead of counting back.
        /// </summary>
        private bool shouldResetOnRemoveAnchor;
        /// <summary>
        /// Box path saved by AnchorToCurrentBoxIndex and read by RestorePositionFromBoxIndex. It is
        /// an index rather than a box reference, so the restore looks the box up again in the
        /// current tree.
        /// </summary>
        private HierarchicalIndex currentBoxHierarchicalIndex;
        /// <summary>
        /// Re-entrancy guard for OnLocationChanging. EnsureDocumentMeasured may call Reset, and
        /// Reset calls OnLocationChanging again; the flag makes that inner call do nothing.
        /// </summary>
        private bool locationChangingSuspended;
        /// <summary>
        /// True while LocationChanged is waiting for the document's PresentationChanged;
        /// OnLocationChanged returns early until DocumentStructureChangeCompletedHandler clears it.
        /// </summary>
        private bool locationChangedSuspended;
        /// <summary>
        /// Lets DetachPresentationChangedWeakEventHandler unsubscribe only after a matching attach.
        /// </summary>
        private bool attachedToPresentationChangedEvent = false;
        /// <summary>
        /// These three wrap static handlers that receive this position as their first argument.
        /// Unsubscribing and Dispose set them to null, and AttachInlineWeakEventHandlers or
        /// SubscribeToDocumentChangeEvents create them again.
        /// </summary>
        private WeakEventHandler<DocumentPosition, EventArgs> structureChangedWeakEventHandler;
        private WeakEventHandler<DocumentPosition, EventArgs> structureChangingWeakEventHandler;
        private WeakEventHandler<DocumentPosition, EventArgs> presentationChangedWeakEventHandler;

        /// <summary>
        /// Serializes subscription changes against Dispose; C# locks are re-entrant on one thread,
        /// so helpers that lock can run inside other locked helpers.
        /// </summary>
        private readonly object lockObject = new object();

        /// <summary>
        /// Supplied only through the first constructor. It runs after each position change, unless
        /// validation is suspended, with a function that reports whether the move went forward.
        /// When validation resumes it runs with a function that always returns true.
        /// </summary>
        private Action<DocumentPosition, Func<bool>> EnsureValidPositionCallback;
        /// <summary>
        /// Nested begin/end count; OnPositionChanged skips the validation callback while any begin
        /// has no matching end.
        /// </summary>
        private BeginEndCounter positionValidationSuspendCounter;

        /// <summary>
        /// Bound in Init to OnPositionChanging/OnPositionChanged for position events and
        /// RaiseLocationChanging/RaiseLocationChanged for location events; Suspend and Resume calls
        /// on them nest.
        /// </summary>
        private SuspendChangingAndChangedActionCounter positionEventsCounter;
        private SuspendChangingAndChangedActionCounter locationEventsCounter;

        /// <summary>
        /// Snapshot saved by TrackPreviousPosition as a box index, used once by IsMoveForward and
        /// then cleared.
        /// </summary>
        private DocumentPosition positionBeforeChange;
        /// <summary>
        /// Created after the walker exists, because it works directly on this position's walker.
        /// </summary>
        private VerticalNavigator verticalNavigator;

        #endregion

        #region Events

        /// <summary>
        /// Occurs when the position is changed.
        /// </summary>
        public event EventHandler PositionChanged;

        /// <summary>
        /// Occurs before the position is chaged.
        /// </summary>
        public event EventHandler PositionChanging;

        /// <summary>
        /// Occurs when the <see cref="Location"/> of the <see cref="DocumentPosition"/> is changed.
        /// <see cref="Location"/> can be changed even after the <see cref="DocumentPosition.PositionChanged"/> 
        /// event has been fired if the position is movedto a different <see cref="RadDocument"/>.
        /// </summary>
        public event EventHandler LocationChanged;

        /// <summary>
        /// Occurs before <see cref="Location"/> of the <see cref="DocumentPosition"/> is changed.
        /// <see cref="Location"/> can be changed even after the <see cref="DocumentPosition.PositionChanged"/> 
        /// event has been fired if the position is movedto a different <see cref="RadDocument"/>.
        /// </summary>
        public event EventHandler LocationChanging;

        #endregion

        #region Constructor

        /// <summary>
        /// Chains to the two-argument constructor first, so the callback is still null during the
        /// Reset done there and construction does not run validation.
        /// </summary>
        public DocumentPosition(DocumentLayoutBox documentBox, bool trackDocumentChangeEvents, Action<DocumentPosition, Func<bool>> ensureValidPositionCallback)
            : this(documentBox, trackDocumentChangeEvents)
        {
            this.EnsureValidPositionCallback = ensureValidPositionCallback;
        }

        /// <summary>
        /// Builds a position at the document's first leaf. Init must come first, because Reset
        /// raises events through the counters it creates.
        /// </summary>
        public DocumentPosition(DocumentLayoutBox documentBox, bool trackDocumentChangeEvents)
        {
            this.Init();
            this.documentBox = documentBox;
            this.trackDocumentChangeEvents = trackDocumentChangeEvents;

            // Position events are suspended and OnLocationChanging is blocked during the first
            // Reset, so it neither measures the document nor sends LocationChanging from a
            // half-built object.
            this.SuspendChangeEvents();
            this.locationChangingSuspended = true;
            this.Reset();
            this.locationChangingSuspended = false;
            // The true flag is passed on to the counter's Resume once the first leaf is set.
            this.ResumeChangeEvents(true);

            // Subscribing needs the walker that Reset built; it does nothing unless the leaf is an
            // inline box and either tracking is on or the layout boxes were not created from
            // content.
            this.SubscribeToInlineBoxEvents();
            this.verticalNavigator = new VerticalNavigator(this);
        }

        public DocumentPosition(DocumentLayoutBox documentBox)
            : this(documentBox, false)
        {
        }

        /// <summary>
        /// A position in the document's layout (its DocumentLayoutBox).
        /// </summary>
        public DocumentPosition(RadDocument document)
            : this(document.DocumentLayoutBox, false)
        {
        }

        public DocumentPosition(RadDocument document, bool trackDocumentChangeEvents)
            : this(document.DocumentLayoutBox, trackDocumentChangeEvents)
        {
        }

        /// <summary>
        /// Copies another position without running Reset and without raising events. It builds its
        /// own walker from the source's walker instead of sharing that instance. The validation
        /// callback is not copied, so copies never run validation.
        /// </summary>
        public DocumentPosition(DocumentPosition documentPosition, bool trackDocumentChangeEvents)
        {
            this.Init();
            this.documentBox = documentPosition.documentBox;
            this.positionHandlerWalker = new PositionHandlerWalker(documentPosition.positionHandlerWalker);
            this.trackDocumentChangeEvents = trackDocumentChangeEvents;
            this.SubscribeToInlineBoxEvents();
            this.verticalNavigator = new VerticalNavigator(this);
        }

        public DocumentPosition(DocumentPosition documentPosition) : this(documentPosition, false)
        {
        }

        /// <summary>
        /// Must run before anything that moves the position, because every move raises events
        /// through the two counters built here.
        /// </summary>
        private void Init()
        {
            this.positionValidationSuspendCounter = new BeginEndCounter();
            this.positionEventsCounter = new SuspendChangingAndChangedActionCounter(
                this.OnPositionChanging, this.OnPositionChanged);
            this.locationEventsCounter = new SuspendChangingAndChangedActionCounter(
                this.RaiseLocationChanging, this.RaiseLocationChanged);
            this.InitializeWeakEventHandlers();
        }

        private void InitializeWeakEventHandlers()
        {
            this.structureChangingWeakEventHandler = new WeakEventHandler<DocumentPosition, EventArgs>(this, DocumentPosition.CurrentInlineBox_ElementStructureChanging);
            this.structureChangedWeakEventHandler = new WeakEventHandler<DocumentPosition, EventArgs>(this, DocumentPosition.CurrentInlineBox_ElementStructureChanged);
            this.presentationChangedWeakEventHandler = new WeakEventHandler<DocumentPosition, EventArgs>(this, DocumentPosition.DocumentStructureChangeCompletedHandler);
        }

        #endregion

        #region Properties

        /// <summary>
        /// Exposes whether a structure change is in progress between AnchorToNextFormattingSymbol
        /// and RemoveAnchorFromNextFormattingSymbol.
        /// </summary>
        internal bool IsAnchoredToNextFormattingSymbol
        {
            get { return this.isAnchoredToNextFormattingSymbol; }
        }

        /// <summary>
        /// Read from the current leaf handler. While the document structure changes,
        /// OnLocationChanged does not rely on it for tracking positions.
        /// </summary>
        public PointF Location
        {
            get
            {
                return this.CurrentPositionHandler.Location;
            }
        }
        
        internal PositionHandler CurrentPositionHandler
        {
            get
            {
                return this.positionHandlerWalker.CurrentHandler;
            }
        }

        internal DocumentLayoutBox DocumentBox
        {
            get { return this.documentBox; }
        }

        /// <summary>
        /// Gets a value indicating whether the current Document position is inside a <see cref="Telerik.WinForms.Documents.Model.TableCell"/>.
        /// </summary>
        public bool IsPositionInsideTable
        {
            get { return this.GetCurrentTableCellBox() != null; }
        }

        #endregion

        #region Event handlers
        /// <summary>
        /// Moves this position's structure-change subscription onto the inline box it now stands
        /// on.
        /// </summary>
        private void SubscribeToInlineBoxEvents()
        {
            InlineBoxPositionHandler handler = this.CurrentPositionHandler as InlineBoxPositionHandler;
            // Nothing is attached when the leaf is not an inline box, or when a non-tracking
            // position sits on layout boxes created from content. Without content-created boxes,
            // even a non-tracking position subscribes.
            if (handler == null || (this.documentBox.AreLayoutBoxesCreatedFromContent && !this.trackDocumentChangeEvents))
            {
                return;
            }

            // Same box as before: re-subscribing would add the handlers a second time.
            if (object.ReferenceEquals(this.attachedToInlineBox, handler.CurrentInline))
            {
                return;
            }

            // The old box is let go first, so at most one box ever holds this position's handlers.
            if (this.attachedToInlineBox != null)
            {
                this.UnsubscribeFromInlineBoxEvents();
            }

            InlineLayoutBox currentInlineBox = handler.CurrentInline;
            this.AttachInlineWeakEventHandlers(currentInlineBox);
            this.attachedToInlineBox = currentInlineBox;
        }

        /// <summary>
        /// Turns tracking on again after UnsubscribeFromDocumentChangeEvents. It recreates the
        /// handler wrappers, because unsubscribing set them to null.
        /// </summary>
        internal void SubscribeToDocumentChangeEvents()
        {
            this.ExecuteSyncActionIfNotDisposed(() =>
                {
                    this.trackDocumentChangeEvents = true;
                    this.InitializeWeakEventHandlers();
                    this.SubscribeToInlineBoxEvents();
                });
        }

        /// <summary>
        /// After this runs, the weak handler fields are null. AttachInlineWeakEventHandlers
        /// recreates them when it needs them.
        /// </summary>
        internal void UnsubscribeFromDocumentChangeEvents()
        {
            this.ExecuteSyncActionIfNotDisposed(() =>
                {
                    this.trackDocumentChangeEvents = false;
                    // The detach calls still use the handler fields, so the fields are set to null
                    // only afterwards.
                    this.UnsubscribeFromInlineBoxEvents();
                    this.DetachPresentationChangedWeakEventHandler();
                    this.structureChangingWeakEventHandler = null;
                    this.structureChangedWeakEventHandler = null;
                    this.presentationChangedWeakEventHandler = null;
                });
        }

        /// <summary>
        /// Safe to call when nothing is attached; it then does nothing.
        /// </summary>
        private void UnsubscribeFromInlineBoxEvents()
        {
            if (this.attachedToInlineBox == null)
            {
                return;
            }

            this.DetachInlineWeakEventHandlers(this.attachedToInlineBox);
            this.attachedToInlineBox = null;
        }

        /// <summary>
        /// The first check avoids taking the lock once the position is disposed. The second check
        /// inside the lock covers a Dispose that finished between the two checks.
        /// </summary>
        private void ExecuteSyncActionIfNotDisposed(Action action)
        {
            if (!disposed)
            {
                lock (this.lockObject)
                {
                    if (!this.disposed)
                    {
                        action.Invoke();
                    }
                }
            }
        }

        /// <summary>
        /// The wrappers may be null after UnsubscribeFromDocumentChangeEvents or Dispose, so they
        /// are rebuilt before the += calls.
        /// </summary>
        private void AttachInlineWeakEventHandlers(InlineLayoutBox currentInlineBox)
        {
            this.ExecuteSyncActionIfNotDisposed(() =>
                {
                    if (this.structureChangingWeakEventHandler == null || this.structureChangedWeakEventHandler == null)
                    {
                        this.InitializeWeakEventHandlers();
                    }

                    currentInlineBox.ElementStructureChanging += this.structureChangingWeakEventHandler.Handler;
                    currentInlineBox.ElementStructureChanged += this.structureChangedWeakEventHandler.Handler;
                });
        }

        private void DetachInlineWeakEventHandlers(InlineLayoutBox currentInlineBox)
        {
            this.ExecuteSyncActionIfNotDisposed(() =>
                {
                    currentInlineBox.ElementStructureChanging -= this.structureChangingWeakEventHandler.Handler;
                    currentInlineBox.ElementStructureChanged -= this.structureChangedWeakEventHandler.Handler;
                });
        }

        /// <summary>
        /// The flag is set together with the subscription, so the detach below runs only after this
        /// has run.
        /// </summary>
        private void AttachPresentationChangedWeakEventHandler()
        {
            this.ExecuteSyncActionIfNotDisposed(() =>
                {
                    this.documentBox.AssociatedDocument.PresentationChanged += this.presentationChangedWeakEventHandler.Handler;
                    this.attachedToPresentationChangedEvent = true;
                });
        }

        private void DetachPresentationChangedWeakEventHandler()
        {
            this.ExecuteSyncActionIfNotDisposed(() =>
                {
                    if (this.attachedToPresentationChangedEvent)
                    {
                        this.documentBox.AssociatedDocument.PresentationChanged -= this.presentationChangedWeakEventHandler.Handler;
                        this.attachedToPresentationChangedEvent = false;
                    }
                });
        }

        /// <summary>
        /// Runs before the inline box's structure changes and records an anchor ahead of the
        /// position, so the position can be rebuilt after the change.
        /// </summary>
        private static void CurrentInlineBox_ElementStructureChanging(DocumentPosition position, object sender, EventArgs e)
        {
            position.ExecuteSyncActionIfNotDisposed(() =>
                {
                    position.AnchorToNextFormattingSymbol();
                });
        }

        /// <summary>
        /// Rebuilds the position from the anchor after the change. A position without tracking then
        /// drops its subscriptions until a later SubscribeToInlineBoxEvents attaches them again.
        /// </summary>
        private static void CurrentInlineBox_ElementStructureChanged(DocumentPosition position, object sender, EventArgs e)
        {
            position.ExecuteSyncActionIfNotDisposed(() =>
                {
                    position.RemoveAnchorFromNextFormattingSymbol();
                });

            if (!position.trackDocumentChangeEvents)
            {
                position.UnsubscribeFromDocumentChangeEvents();
            }
        }

        /// <summary>
        /// Runs once: it unsubscribes itself, clears the suspension set in OnLocationChanged, and
        /// raises the deferred LocationChanged with false, so lastCursorInitLocation keeps its old
        /// value.
        /// </summary>
        private static void DocumentStructureChangeCompletedHandler(DocumentPosition position, object sender, EventArgs e)
        {
            position.DetachPresentationChangedWeakEventHandler();
            position.locationChangedSuspended = false;
            position.OnLocationChanged(false);
        }
        #endregion

        #region State and position validation

        /// <summary>
        /// Moves to the document's first leaf with a new walker. Both the changing and the changed
        /// notification fire after the walker has been replaced.
        /// </summary>
        public void Reset()
        {
            this.positionHandlerWalker = new PositionHandlerWalker(this.documentBox);
            this.positionHandlerWalker.MoveToFirstLeafPositionHandler();

            this.CallOnPositionChanging();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Saves the position as a hierarchical box index for RestorePositionFromBoxIndex. A
        /// position at index 0 of a box is stored as the end of the previous span in the same
        /// parent element. For example, if the previous span is "abc", the index stores that span
        /// with 3. Index -1 means there is no such span.
        /// </summary>
        public void AnchorToCurrentBoxIndex()
        {
            int indexInSpan = this.GetCurrentPositionInSpan();
            LayoutBox currentBox = this.GetCurrentInlineBox();

            if (indexInSpan == 0)
            {
                SpanLayoutBox span = DocumentStructureCollection.GetPreviousSiblingForDocumentElement(currentBox, currentBox.Parent.AssociatedDocumentElement) as SpanLayoutBox;
                if (span != null)
                {
                    indexInSpan = span.Text.Length;
                    currentBox = span;
                }
                else
                {
                    indexInSpan = -1;
                }
            }

            this.currentBoxHierarchicalIndex = HierarchicalIndex.GetHierarchicalIndexByBox(currentBox, indexInSpan);
        }

        /// <summary>
        /// Rebuilds the position from the saved index. If the box is no longer found, the position
        /// does not change. With raiseEvent null, MoveToInline raises no events; true raises
        /// position events and false raises location events.
        /// </summary>
        public void RestorePositionFromBoxIndex(bool? raiseEvent = null)
        {
            InlineLayoutBox indexBox = HierarchicalIndex.GetBoxByHierarchicalIndex(
                this.documentBox, this.currentBoxHierarchicalIndex) as InlineLayoutBox;
            if (indexBox != null)
            {
                int indexInBox = this.currentBoxHierarchicalIndex.IndexInInlineAfterRestore;
                if (indexInBox != -1)
                {
                    // An index equal to the text length means the end of that span. The position
                    // moves to index 0 of the next sibling, or to index 0 of the same box if there
                    // is no sibling. Saved "abc" with 3 therefore lands at the start of the box
                    // after "abc".
                    if (indexBox.Text.Length == indexInBox)
                    {
                        InlineLayoutBox next = (InlineLayoutBox)DocumentStructureCollection.GetNextSiblingForDocumentElement(
                            indexBox, indexBox.Parent.AssociatedDocumentElement);
                        if (next != null)
                        {
                            indexBox = next;
                        }

                        indexInBox = 0;
                    }
                }
                else
                {
                    // -1 from AnchorToCurrentBoxIndex (no previous span) maps to the start of the
                    // box.
                    indexInBox = 0;
                }

                this.MoveToInline(indexBox, indexInBox, raiseEvent);
            }
        }

        /// <summary>
        /// Called before a structure change. The work is done on a copy, so this position does not
        /// move and raises no events here.
        /// </summary>
        public void AnchorToNextFormattingSymbol()
        {
            DocumentPosition positionCopy = new DocumentPosition(this);
            InlineLayoutBox currentBox = positionCopy.GetCurrentInlineBox();

            if (this.documentBox.AreLayoutBoxesCreatedFromContent)
            {
                // Positions left in the current box from the current index; for example, index 2
                // in a 5-position box gives 3.
                this.anchorCharactersOffset = currentBox.PositionsCountInBox - positionCopy.GetCurrentPositionInSpan();
                this.anchoredFromMarkerBox = currentBox as AnnotationMarkerLayoutBox;
                this.anchorHasMovedToNext = positionCopy.MoveToNextInline();
                currentBox = positionCopy.GetCurrentInlineBox();
                // Adds the size of each box that is not read-only until a read-only box is
                // reached. With a following 4-position editable box and then a read-only box, the
                // offset becomes 3 + 4 = 7, and the read-only box becomes the anchor.
                while (!currentBox.IsReadonly)
                {
                    this.anchorCharactersOffset += currentBox.PositionsCountInBox;
                    bool hasMovedToNext = positionCopy.MoveToNextInline();
                    currentBox = positionCopy.GetCurrentInlineBox();
                    if (!hasMovedToNext)
                    {
                        break;
                    }
                }

                // The walk ran out at the end of the document without finding a read-only box, so
                // counting back from the last box would not lead back to this spot.
                if (!currentBox.IsReadonly)
                {
                    this.shouldResetOnRemoveAnchor = true;
                }
            }

            // Without content-created layout boxes the walk is skipped, and the anchor is simply
            // the current box.
            this.anchorToInlineBox = currentBox;
            this.isAnchoredToNextFormattingSymbol = true;
        }

        /// <summary>
        /// Rebuilds the position after a structure change from the anchor and offset recorded by
        /// AnchorToNextFormattingSymbol. The position events of the intermediate moves are held by
        /// the counter until the final resume.
        /// </summary>
        public void RemoveAnchorFromNextFormattingSymbol()
        {
            if (!this.isAnchoredToNextFormattingSymbol)
            {
                return;
            }

            this.SuspendChangeEvents();

            this.isAnchoredToNextFormattingSymbol = false;

            // With no usable anchor, the position falls back to the document's first leaf.
            if (this.shouldResetOnRemoveAnchor || this.anchorToInlineBox.IsRemoved)
            {
                this.shouldResetOnRemoveAnchor = false;
                this.Reset();
                this.SubscribeToInlineBoxEvents();
            }
            else
            {
                // A marker the position stood on that the change removed no longer has its
                // position, so it is not counted back from the anchor.
                if (this.anchoredFromMarkerBox != null && this.anchoredFromMarkerBox.IsRemoved && this.anchoredFromMarkerBox != this.anchorToInlineBox)
                {
                    // Example: a 1-position marker with an offset of 7 leaves 6 positions to count
                    // back.
                    this.anchorCharactersOffset -= this.anchoredFromMarkerBox.PositionsCountInBox;
                    if (this.anchorCharactersOffset == 0)
                    {
                        // Nothing stood between the marker and the anchor: the position is the
                        // anchor's start.
                        this.anchorHasMovedToNext = false;
                        this.anchorCharactersOffset = this.anchorToInlineBox.PositionsCountInBox;
                    }
                }

                // Starts at index 0 of the anchor. When the walk had left the original box, it
                // steps back one inline, because every counted position lies before the anchor.
                this.MoveToInline(this.anchorToInlineBox, 0, null);
                if (this.anchorHasMovedToNext)
                {
                    this.MoveToPreviousInline();
                }

                InlineLayoutBox currentBox = this.GetCurrentInlineBox();
                // Walks back one box at a time while the offset is larger than the box. With an
                // offset of 7, a 4-position box leaves 3, and the next box, of 5 positions, then
                // holds the target.
                while (currentBox != null && this.anchorCharactersOffset > currentBox.PositionsCountInBox)
                {
                    this.anchorCharactersOffset -= currentBox.PositionsCountInBox;
                    bool hasMovedToPrevious = this.MoveToPreviousInline();
                    if (!hasMovedToPrevious)
                    {
                        break;
                    }

                    currentBox = this.GetCurrentInlineBox();
                }

                if (currentBox != null)
                {
                    // A negative index means the boxes shrank below the counted offset; for
                    // example, 4 positions against an offset of 6. The position then resets to the
                    // document's first leaf.
                    if (currentBox.PositionsCountInBox - this.anchorCharactersOffset < 0)
                    {
                        this.Reset();
                    }
                    else
                    {
                        // Index = box size − remaining offset: 5 − 3 = 2, the index that was
                        // recorded before the change.
                        this.MoveToInline(currentBox, currentBox.PositionsCountInBox - this.anchorCharactersOffset, null);
                    }

                    // Moves the subscription to the box now under the position, for the next
                    // structure change.
                    this.SubscribeToInlineBoxEvents();
                }
            }

            // Resumes with false; how the counter treats that flag is decided in the counter's
            // Resume.
            this.ResumeChangeEvents(false);
        }

        /// <summary>
        /// Puts the position on a given inline box and index. shouldRiseEvents true raises position
        /// events, false raises only location events, and null raises none. An index past the
        /// span's text moves to the current word end, unless the box is a paragraph-end Enter
        /// symbol.
        /// </summary>
        internal void MoveToInline(InlineLayoutBox inlineLayoutBox, int index, bool? shouldRiseEvents)
        {
            if (shouldRiseEvents.HasValue)
            {
                if (shouldRiseEvents.Value)
                {
                    this.CallOnPositionChanging();
                }
                else
                {
                    OnLocationChanging();
                }
            }

            this.positionHandlerWalker.Clear();
            // The walker is cleared and restarted at the box's own handler, so later MoveUp calls
            // climb from this box's handler, not from the old chain.
            this.positionHandlerWalker.CurrentHandler = inlineLayoutBox.GetPositionHandler();
            SpanBoxPositionHandler handler = this.positionHandlerWalker.CurrentHandler as SpanBoxPositionHandler;
            if (handler != null)
            {
                // In range: for example, text "abc" with index 2 keeps index 2, but index 3 is not
                // less than 3 and goes to the branch below.
                if (handler.CurrentSpanBox.Text.Length > index)
                {
                    handler.CurrentPositionInSpanBox = index;
                }
                else
                {
                    // GetCurrentSpanBox calls EnsureDocumentMeasured, which resets the position
                    // when the layout boxes are not created from content.
                    FormattingSymbolLayoutBox formattingSymbol = this.GetCurrentSpanBox() as FormattingSymbolLayoutBox;
                    if (formattingSymbol == null || formattingSymbol.FormattingSymbol != FormattingSymbols.Enter)
                    {
                        this.MoveToCurrentWordEnd();
                    }
                }
            }

            // The old subscription is always dropped. With true, CallOnPositionChanged subscribes
            // again; otherwise only a tracking position subscribes again here.
            this.UnsubscribeFromInlineBoxEvents();

            if (this.CurrentPositionHandler is InlineBoxPositionHandler)
            {
                if (shouldRiseEvents.HasValue)
                {
                    if (shouldRiseEvents.Value)
                    {
                        this.CallOnPositionChanged(true);
                    }
                    else
                    {
                        OnLocationChanged(true);
                    }
                }

                if (!shouldRiseEvents.HasValue || !shouldRiseEvents.Value)
                {
                    if (this.trackDocumentChangeEvents)
                    {
                        this.SubscribeToInlineBoxEvents();
                    }
                }
            }
        }

        #endregion

        #region Events handling

        /// <summary>
        /// Suspend/Resume calls nest in the counter; the location resume always passes true.
        /// </summary>
        internal void SuspendLocationEvents()
        {
            this.locationEventsCounter.Suspend();
        }

        internal void ResumeLocationEvents()
        {
            this.locationEventsCounter.Resume(true);
        }

        /// <summary>
        /// Used by the constructor and by the anchor restore to hold
        /// PositionChanging/PositionChanged across several internal steps.
        /// </summary>
        internal void SuspendChangeEvents()
        {
            this.positionEventsCounter.Suspend();
        }

        internal void ResumeChangeEvents(bool shouldRaiseChangeEvent)
        {
            this.positionEventsCounter.Resume(shouldRaiseChangeEvent);
        }

        /// <summary>
        /// Location first, then position: OnLocationChanging may measure the document before the
        /// PositionChanging listeners run.
        /// </summary>
        private void CallOnPositionChanging()
        {
            this.OnLocationChanging();
            this.positionEventsCounter.InvokeChanging();
        }

        /// <summary>
        /// Re-subscribes to the new inline box and updates location state before PositionChanged,
        /// so its listeners see the new Location.
        /// </summary>
        private void CallOnPositionChanged(bool changesCursorInitialLocation)
        {
            this.SubscribeToInlineBoxEvents();
            this.OnLocationChanged(changesCursorInitialLocation);
            this.positionEventsCounter.InvokeChanged();
        }

        /// <summary>
        /// The snapshot is taken before listeners run, so IsMoveForward later compares against the
        /// place the position left.
        /// </summary>
        protected virtual void OnPositionChanging()
        {
            this.TrackPreviousPosition();
            if (this.PositionChanging != null)
            {
                this.PositionChanging(this, EventArgs.Empty);
            }
        }

        protected virtual void OnPositionChanged()
        {
            // IsMoveForward is passed as a delegate, so the comparison runs only if the callback
            // calls it. It clears the snapshot, so a second call returns true.
            if (EnsureValidPositionCallback != null && !positionValidationSuspendCounter.IsUpdateInProgress)
            {
                EnsureValidPositionCallback(this, this.IsMoveForward);
            }
            
            if (this.PositionChanged != null)
            {
                this.PositionChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Stores the current spot as a box index, but only when a validation callback exists and
        /// the current box still exists. The line-start and line-end moves call it again just
        /// before their last step.
        /// </summary>
        private void TrackPreviousPosition()
        {
            if (EnsureValidPositionCallback != null)
            {
                positionBeforeChange = null;
                InlineLayoutBox currentBox = this.GetCurrentInlineBox();
                if (currentBox != null && !currentBox.IsRemoved)
                {
                    positionBeforeChange = new DocumentPosition(this);
                    positionBeforeChange.AnchorToCurrentBoxIndex();
                }
            }
        }

        /// <summary>
        /// No snapshot counts as forward. The snapshot is restored without events and compared
        /// using &gt;=, so an unchanged position also counts as forward.
        /// </summary>
        private bool IsMoveForward()
        {
            if (this.positionBeforeChange == null)
            {
                return true;
            }

            this.positionBeforeChange.RestorePositionFromBoxIndex();
            bool isForward = this >= this.positionBeforeChange;
            this.positionBeforeChange = null;
            return isForward;
        }
        
        /// <summary>
        /// Location events are dropped while the document box is being measured.
        /// </summary>
        private bool ShouldFireLocationEvents()
        {
            return !this.documentBox.IsMeasureInProgress;
        }

        /// <summary>
        /// Measures the document before LocationChanging, so listeners read a Location that matches
        /// the layout. The flag stops the Reset inside EnsureDocumentMeasured from calling back in
        /// here.
        /// </summary>
        protected virtual void OnLocationChanging()
        {
            if (!this.locationChangingSuspended && this.ShouldFireLocationEvents())
            {
                this.locationChangingSuspended = true;
                this.EnsureDocumentMeasured();
                this.locationChangingSuspended = false;

                this.locationEventsCounter.InvokeChanging();
            }
        }

        protected virtual void OnLocationChanged(bool changesCursorInitialLocation)
        {
            if (this.locationChangedSuspended)
            {
                return;
            }

            RadDocument document = this.documentBox.AssociatedDocument;
            // While the document structure is changing, Location is not reliable. For a tracking
            // position, LocationChanged is deferred until PresentationChanged, and later calls
            // return early until then.
            if (document.StructureChangeInProgress)
            {
                if (this.trackDocumentChangeEvents)
                {
                    this.locationChangedSuspended = true;
                    this.AttachPresentationChangedWeakEventHandler();
                }
                
                return;
            }

            // Vertical moves pass false, so the X they aim at survives a run of up/down moves.
            if (changesCursorInitialLocation == true)
            {
                this.lastCursorInitLocation = this.Location;
            }

            // Skipped while measuring or when the document box reports ContainersMerged.
            if (this.ShouldFireLocationEvents() && !this.DocumentBox.ContainersMerged)
            {
                this.locationEventsCounter.InvokeChanged();
            }
        }
        
        private void RaiseLocationChanging()
        {
            if (this.LocationChanging != null)
            {
                this.LocationChanging(this, EventArgs.Empty);
            }
        }

        private void RaiseLocationChanged()
        {
            if (this.LocationChanged != null)
            {
                this.LocationChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Without content-created layout boxes, this measures and arranges the owner document. It
        /// then resets the position to the document's first leaf, so the position afterwards stands
        /// at the start.
        /// </summary>
        private void EnsureDocumentMeasured()
        {
            if (!this.documentBox.AreLayoutBoxesCreatedFromContent)
            {
                this.documentBox.OwnerDocument.EnsureDocumentMeasuredAndArranged();
                this.Reset();
            }
        }

        #endregion

        #region Validation support

        /// <summary>
        /// Paired with ResumePositionValidation; calls nest, and OnPositionChanged skips validation
        /// until the outermost resume.
        /// </summary>
        internal void SuspendPositionValidation()
        {
            this.positionValidationSuspendCounter.BeginUpdate();
        }

        internal void ResumePositionValidation()
        {
            // Only the outermost resume triggers validation, which then runs once with a direction
            // function that always returns true.
            this.positionValidationSuspendCounter.EndUpdate();
            if (!this.positionValidationSuspendCounter.IsUpdateInProgress)
            {
                this.OnPositionValidationResumed();
            }
        }

        private void OnPositionValidationResumed()
        {
            if (this.EnsureValidPositionCallback != null)
            {
                this.EnsureValidPositionCallback(this, () => { return true; });
            }
        }
        #endregion

        #region Public methods

        /// <summary>
        /// Uses a temporary position on the box's root document, so the events of its moves fire
        /// only on that temporary object.
        /// </summary>
        public static InlineLayoutBox FindFirstBoxForWord(InlineLayoutBox inlineLayoutBox)
        {
            DocumentPosition position = new DocumentPosition(inlineLayoutBox.GetRootDocument());
            position.MoveToInline(inlineLayoutBox, 0);
            position.MoveToCurrentWordStart();
            return position.GetCurrentInlineBox();
        }

        /// <summary>
        /// Steps back one position from the word end, so the result is the box holding the word's
        /// last character rather than the box after it.
        /// </summary>
        public static InlineLayoutBox FindLastBoxForWord(InlineLayoutBox inlineLayoutBox)
        {
            DocumentPosition position = new DocumentPosition(inlineLayoutBox.GetRootDocument());
            position.MoveToInline(inlineLayoutBox, 0);
            position.MoveToCurrentWordEnd();
            position.MoveToPrevious();
            return position.GetCurrentInlineBox();
        }

        /// <summary>
        /// A paragraph can span several layout boxes, so IsFirstBox requires its first one. The
        /// position must also be on that box's first child at index 0.
        /// </summary>
        public static bool IsAtParagraphStart(DocumentPosition documentPosition)
        {
            ParagraphLayoutBox paragraph = documentPosition.GetCurrentParagraphBox();
            return paragraph.IsFirstBox &&
                   object.ReferenceEquals(paragraph.ChildLayoutBoxes.First, documentPosition.GetCurrentInlineBox()) &&
                   documentPosition.GetCurrentPositionInSpan() == 0;
        }

        /// <summary>
        /// True anywhere on the paragraph's Enter symbol, whatever the index in it.
        /// </summary>
        public static bool IsAtParagraphEnd(DocumentPosition documentPosition)
        {
            FormattingSymbolLayoutBox formattingSymbol = documentPosition.GetCurrentSpanBox() as FormattingSymbolLayoutBox;
            return formattingSymbol != null && formattingSymbol.FormattingSymbol == FormattingSymbols.Enter;
        }

        /// <summary>
        /// Compares with a copy moved to the cell's first position; == compares the current
        /// handlers.
        /// </summary>
        public static bool IsAtCellStart(DocumentPosition documentPosition)
        {
            if (!documentPosition.IsPositionInsideTable)
            {
                return false;
            }

            DocumentPosition positionCopy = new DocumentPosition(documentPosition, false);
            positionCopy.MoveToFirstPositionInTableCell();

            return documentPosition == positionCopy;
        }

        public static bool IsAtDocumentStart(DocumentPosition documentPosition)
        {
            DocumentPosition positionCopy = new DocumentPosition(documentPosition, false);
            positionCopy.MoveToFirstPositionInDocument();

            return documentPosition == positionCopy;
        }

        public static bool IsAtDocumentEnd(DocumentPosition documentPosition)
        {
            DocumentPosition positionCopy = new DocumentPosition(documentPosition, false);
            positionCopy.MoveToLastPositionInDocument();

            return documentPosition == positionCopy;
        }

        /// <summary>
        /// True on an end-of-cell formatting symbol, whatever the index.
        /// </summary>
        public static bool IsAtCellEnd(DocumentPosition documentPosition)
        {
            FormattingSymbolLayoutBox formattingSymbol = documentPosition.GetCurrentInlineBox() as FormattingSymbolLayoutBox;
            return formattingSymbol != null && formattingSymbol.IsEndOfCell;
        }

        /// <summary>
        /// A cell start that is also on its row's first child cell box.
        /// </summary>
        public static bool IsAtRowStart(DocumentPosition documentPosition)
        {
            if (!IsAtCellStart(documentPosition))
            {
                return false;
            }

            TableCellLayoutBox cell = documentPosition.GetCurrentTableCellBox();
            return object.ReferenceEquals(cell.Parent.ChildLayoutBoxes.First, cell);
        }

        /// <summary>
        /// Rejects positions inside skip ranges, past the box's last position, on markers that skip
        /// the position before them, on ends of skipping ranges, and just after markers that skip
        /// the position after them.
        /// </summary>
        internal static bool IsValidPosition(DocumentPosition p)
        {
            if (DocumentPosition.IsPositionInSkipPositionRange(p))
            {
                return false;
            }

            int inBoxPosition = p.GetCurrentPositionInSpan();
            InlineLayoutBox currentInlineBox = p.GetCurrentInlineBox();
            // PositionsCountInBox is an exclusive bound: a 3-position box allows indexes 0 to 2.
            if (inBoxPosition >= currentInlineBox.PositionsCountInBox)
            {
                return false;
            }
            
            AnnotationMarkerLayoutBox annotationMarkerBox = currentInlineBox as AnnotationMarkerLayoutBox;
            if (annotationMarkerBox != null)
            {
                if (annotationMarkerBox.AssociatedAnnotationMarker.SkipPositionBefore)
                {
                    return false;
                }

                if (p.GetCurrentInline() is AnnotationRangeEnd &&
                    ((AnnotationRangeEnd)p.GetCurrentInline()).Start.SkipPositionsInRange)
                {
                    return false;
                }
            }

            // Index 0 sits directly after the previous inline box, so a marker there that skips
            // the position after it makes this spot invalid.
            if (inBoxPosition == 0)
            {
                annotationMarkerBox = p.GetPreviousInlineBox() as AnnotationMarkerLayoutBox;
                if (annotationMarkerBox != null && annotationMarkerBox.AssociatedAnnotationMarker.SkipPositionAfter)
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// True when any annotation range containing the current inline has SkipPositionsInRange
        /// set.
        /// </summary>
        internal static bool IsPositionInSkipPositionRange(DocumentPosition position)
        {
            return position.DocumentBox.AssociatedDocument.GetContainingAnnotationRanges<AnnotationRangeStart>(position.GetCurrentInline(), false)
                .Any(annotationRangeStart => annotationRangeStart.SkipPositionsInRange);
        }

        /// <summary>
        /// All five conditions together: first section box, its first paragraph box, first fragment
        /// of that paragraph, first inline, index 0.
        /// </summary>
        internal static bool IsAtSectionStart(DocumentPosition documentPosition)
        {
            SectionLayoutBox section = documentPosition.GetCurrentSectionBox();
            ParagraphLayoutBox paragraph = documentPosition.GetCurrentParagraphBox();

            bool isAtSectionStart = section.IsFirstBox &&
                                    object.ReferenceEquals(section.ChildLayoutBoxes.First, paragraph) &&
                                    paragraph.IsFirstBox &&
                                    object.ReferenceEquals(paragraph.ChildLayoutBoxes.First, documentPosition.GetCurrentInlineBox()) &&
                                    documentPosition.GetCurrentPositionInSpan() == 0;

            return isAtSectionStart;
        }

        /// <summary>
        /// Mirrors IsAtSectionStart using the last boxes, but still requires index 0 of the last
        /// inline box.
        /// </summary>
        internal static bool IsAtSectionEnd(DocumentPosition documentPosition)
        {
            SectionLayoutBox section = documentPosition.GetCurrentSectionBox();
            ParagraphLayoutBox paragraph = documentPosition.GetCurrentParagraphBox();

            bool isAtSectionEnd = section.IsLastBox &&
                                  object.ReferenceEquals(section.ChildLayoutBoxes.Last, paragraph) &&
                                  paragraph.IsLastBox &&
                                  object.ReferenceEquals(paragraph.ChildLayoutBoxes.Last, documentPosition.GetCurrentInlineBox()) &&
                                  documentPosition.GetCurrentPositionInSpan() == 0;

            return isAtSectionEnd;
        }
        
        internal static bool IsAtBlockContainerStart(DocumentPosition documentPosition)
        {
            bool isAtCellStart = IsAtCellStart(documentPosition);
            bool isAtSectionStart = IsAtSectionStart(documentPosition);
            bool isAtBlockContainerStart = isAtCellStart || isAtSectionStart;

            return isAtBlockContainerStart;
        }

        /// <summary>
        /// True when the position before this one is inside a table cell and this one is outside
        /// that table. Example: at the start of the paragraph right after a table, the previous
        /// position is in the last cell and this one has no cell, so the result is true.
        /// </summary>
        internal static bool IsAfterTableEnd(DocumentPosition documentPosition)
        {
            DocumentPosition nextPosition = new DocumentPosition(documentPosition);
            DocumentPosition previousPosition = new DocumentPosition(documentPosition);
            previousPosition.MoveToPrevious();
            TableCellLayoutBox previousCellBox = previousPosition.GetCurrentTableCellBox();
            
            if (previousCellBox == null)
            {
                return false;
            }

            TableCellLayoutBox nextCellBox = nextPosition.GetCurrentTableCellBox();

            // Being in another table also counts as after the previous table's end.
            if (nextCellBox != null)
            {
                return !object.ReferenceEquals(nextCellBox.AssociatedTableCell.Row.Table, previousCellBox.AssociatedTableCell.Row.Table);
            }
            else
            {
                return true;
            }
        }

        /// <summary>
        /// Walks siblings until a box reports IsValidPosition; returns null when none is found.
        /// </summary>
        internal static LayoutBox GetNextValidPosition(LayoutBox box)
        {
            while (box != null && !box.IsValidPosition)
            {
                box = DocumentStructureCollection.GetNextSibling(box);
            }

            return box;
        }

        internal static LayoutBox GetPreviousValidPosition(LayoutBox box)
        {
            while (box != null && !box.IsValidPosition)
            {
                box = DocumentStructureCollection.GetPreviousSibling(box);
            }

            return box;
        }

        /// <summary>
        /// Descends to the first leaf only when the walker stops on a container handler.
        /// </summary>
        internal void EnsureLeafPosition()
        {
            if (this.CurrentPositionHandler is ContainerPositionHandler)
            {
                this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            }
        }
        #endregion

        #region Internal navigation methods

        /// <summary>
        /// Moves one position forward: climbs until an ancestor can advance, advances it, and
        /// descends to its first leaf. At the document end it descends to the last leaf and returns
        /// false. It repeats until the leaf is an inline box, so the result is that of the last
        /// attempt.
        /// </summary>
        private bool MoveToNextInternal()
        {
            if (this.CurrentPositionHandler == null)
            {
                return false;
            }

            while (!this.CurrentPositionHandler.CanMoveToNext && this.positionHandlerWalker.CanMoveUp)
            {
                this.positionHandlerWalker.MoveUp();
            }

            bool result = this.CurrentPositionHandler.CanMoveToNext;
            if (result)
            {
                this.CurrentPositionHandler.MoveToNext();
                this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            }
            else
            {
                this.positionHandlerWalker.MoveToLastLeafPositionHandler();
            }

            if (!(this.CurrentPositionHandler is InlineBoxPositionHandler))
            {
                result = this.MoveToNextInternal();
            }

            return result;
        }

        /// <summary>
        /// Mirror of MoveToNextInternal. Each call first builds a new DocumentPosition on the same
        /// document box, which runs Reset, to find out whether it already stands at the document
        /// start.
        /// </summary>
        private bool MoveToPreviousInternal()
        {
            if (this.CurrentPositionHandler == null)
            {
                return false;
            }

            DocumentPosition start = new DocumentPosition(this.documentBox);
            if (this == start)
            {
                // At the document start the walker is normalized to the first inline leaf and
                // false is returned.
                this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
                if (!(this.CurrentPositionHandler is InlineBoxPositionHandler))
                {
                    this.MoveToNextInternal();
                }

                return false;
            }

            while (!this.CurrentPositionHandler.CanMoveToPrevious && this.positionHandlerWalker.CanMoveUp)
            {
                this.positionHandlerWalker.MoveUp();
            }

            bool result = this.CurrentPositionHandler.CanMoveToPrevious;
            if (result)
            {
                this.CurrentPositionHandler.MoveToPrevious();
                this.positionHandlerWalker.MoveToLastLeafPositionHandler();
            }
            else
            {
                this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            }

            if (!(this.CurrentPositionHandler is InlineBoxPositionHandler))
            {
                result = this.MoveToPreviousInternal();
            }

            return result;
        }

        private bool MoveToNextSameLevelInternal()
        {
            if (this.CurrentPositionHandler == null)
            {
                return false;
            }

            int steps = 0;
            while (!this.CurrentPositionHandler.CanMoveToNext && this.positionHandlerWalker.CanMoveUp)
            {
                steps++;
                this.positionHandlerWalker.MoveUp();
            }

            bool result = this.CurrentPositionHandler.CanMoveToNext;
            if (result)
            {
                this.CurrentPositionHandler.MoveToNext();
                this.positionHandlerWalker.MoveDownFirst(steps);
            }
            else
            {
                this.positionHandlerWalker.MoveDownLast(steps);
            }

            return result;
        }

        private bool MoveToPreviousSameLevelInternal()
        {
            if (this.CurrentPositionHandler == null)
            {
                return false;
            }

            int steps = 0;
            while (!this.CurrentPositionHandler.CanMoveToPrevious && this.positionHandlerWalker.CanMoveUp)
            {
                steps++;
                this.positionHandlerWalker.MoveUp();
            }

            bool result = this.CurrentPositionHandler.CanMoveToPrevious;
            if (result)
            {
                this.CurrentPositionHandler.MoveToPrevious();
                this.positionHandlerWalker.MoveDownLast(steps);
            }
            else
            {
                this.positionHandlerWalker.MoveDownFirst(steps);
            }

            return result;
        }

        private void ValidateHandlerWalkerState()
        {
        }

        /// <summary>
        /// Follows boxes of the same paragraph forward. Example: a paragraph laid out as fragments
        /// A, B, C gives C, the fragment that holds its end.
        /// </summary>
        private ParagraphLayoutBox GetLastParagraphBox(ParagraphLayoutBox paragraphBox)
        {
            ParagraphLayoutBox nextParagraph = paragraphBox;
            while (nextParagraph != null && nextParagraph.AssociatedParagraph == paragraphBox.AssociatedParagraph)
            {
                paragraphBox = nextParagraph;
                nextParagraph = DocumentStructureCollection.GetNextSiblingForDocumentElementOnSameLevel(nextParagraph, null) as ParagraphLayoutBox;
            }

            return paragraphBox;
        }

        /// <summary>
        /// Same walk for a table cell laid out as several cell boxes, returning the cell's last
        /// box.
        /// </summary>
        private TableCellLayoutBox GetLastCellBox(TableCellLayoutBox cellBox)
        {
            TableCellLayoutBox nextCell = cellBox;
            while (nextCell != null && nextCell.AssociatedTableCell == cellBox.AssociatedTableCell)
            {
                cellBox = nextCell;
                nextCell = DocumentStructureCollection.GetNextSiblingForDocumentElementOnSameLevel(nextCell, null) as TableCellLayoutBox;
            }

            return cellBox;
        }
        #endregion

        #region Public get navigation methods

        /// <summary>
        /// 0 for any leaf that is not a span handler, so callers cannot tell such a leaf apart from
        /// the start of a span.
        /// </summary>
        public int GetCurrentPositionInSpan()
        {
            SpanBoxPositionHandler textHandler = this.CurrentPositionHandler as SpanBoxPositionHandler;
            if (textHandler == null)
            {
                return 0;
            }

            return textHandler.CurrentPositionInSpanBox;
        }

        /// <summary>
        /// Formatting symbols return their own text. Otherwise a selection on the owner document
        /// runs from the current word start to the word end, and its text is returned. This
        /// position does not move.
        /// </summary>
        public string GetCurrentWord()
        {
            if (!(this.CurrentPositionHandler is SpanBoxPositionHandler))
            {
                return string.Empty;
            }

            DocumentPosition positionCopy = new DocumentPosition(this);
            FormattingSymbolLayoutBox formattingSymbol = positionCopy.GetCurrentSpanBox() as FormattingSymbolLayoutBox;
            if (formattingSymbol != null)
            {
                return Span.GetInlineBoxText(formattingSymbol, true);
            }

            positionCopy.MoveToCurrentWordStart();
            DocumentPosition wordEnd = new DocumentPosition(this);
            wordEnd.MoveToCurrentWordEnd();
            DocumentSelection selection = new DocumentSelection(this.DocumentBox.OwnerDocument);
            selection.SetSelectionStart(positionCopy);
            selection.AddSelectionEnd(wordEnd);
            return selection.GetSelectedText();
        }

        /// <summary>
        /// EnsureDocumentMeasured runs first, so when the layout boxes are not created from content
        /// this call resets the position before the span is read.
        /// </summary>
        public SpanLayoutBox GetCurrentSpanBox()
        {
            this.EnsureDocumentMeasured();
            SpanBoxPositionHandler textHandler = this.CurrentPositionHandler as SpanBoxPositionHandler;
            if (textHandler == null)
            {
                return null;
            }

            return textHandler.CurrentSpanBox;
        }

        /// <summary>
        /// Null when the leaf handler's box is not an inline box.
        /// </summary>
        public InlineLayoutBox GetCurrentInlineBox()
        {
            InlineLayoutBox result = this.CurrentPositionHandler.Box as InlineLayoutBox;
            return result;
        }

        /// <summary>
        /// Climbs cell box → row box → table box; null at the first missing level.
        /// </summary>
        public TableLayoutBox GetCurrentTableBox()
        {
            TableRowLayoutBox rowBox = this.GetCurrentTableRowBox();
            if (rowBox == null)
            {
                return null;
            }

            return rowBox.Parent as TableLayoutBox;
        }

        public TableRowLayoutBox GetCurrentTableRowBox()
        {
            TableCellLayoutBox cellBox = this.GetCurrentTableCellBox();
            if (cellBox == null)
            {
                return null;
            }

            return cellBox.Parent as TableRowLayoutBox;
        }

        public TableCellLayoutBox GetCurrentTableCellBox()
        {
            ParagraphLayoutBox paragraph = this.GetCurrentParagraphBox();
            if (paragraph != null && paragraph.Parent != null)
            {
                return this.GetCurrentParagraphBox().Parent as TableCellLayoutBox;
            }

            return null;
        }

        /// <summary>
        /// Works on a copy that descends to the first leaf, so this position does not move. An
        /// inline box gives its ValidParent; otherwise the handler's own box is used if it is a
        /// paragraph box.
        /// </summary>
        public ParagraphLayoutBox GetCurrentParagraphBox()
        {
            DocumentPosition positionCopy = new DocumentPosition(this);
            positionCopy.positionHandlerWalker.MoveToFirstLeafPositionHandler();

            InlineLayoutBox inline;
            ParagraphLayoutBox result;
            if (positionCopy.CurrentPositionHandler.Box is InlineLayoutBox)
            {
                inline = positionCopy.GetCurrentInlineBox();
                result = (ParagraphLayoutBox)inline.ValidParent;
            }
            else
            {
                result = positionCopy.CurrentPositionHandler.Box as ParagraphLayoutBox;
            }

            return result;
        }

        public Section GetCurrentSection()
        {
            return this.GetCurrentSectionBox().AssociatedSection;
        }

        /// <summary>
        /// Climbs parent handlers from the leaf; null if no ancestor handler holds a section box.
        /// </summary>
        public SectionLayoutBox GetCurrentSectionBox()
        {
            SectionLayoutBox section = null;
            PositionHandler handler = this.positionHandlerWalker.CurrentHandler;
            while (handler != null && !(handler.Box is SectionLayoutBox))
            {
                handler = handler.GetParentHandler();
            }

            if (handler != null)
            {
                section = (SectionLayoutBox)handler.Box;
            }

            return section;
        }

        /// <summary>
        /// This and the following lookups move a copy and read from it; null when the copy cannot
        /// move, for example when already at the document start or end.
        /// </summary>
        public InlineLayoutBox GetPreviousInlineBox()
        {
            DocumentPosition positionCopy = new DocumentPosition(this);
            if (!positionCopy.MoveToPreviousInline())
            {
                return null;
            }

            return positionCopy.GetCurrentInlineBox();
        }

        public InlineLayoutBox GetNextInlineBox()
        {
            DocumentPosition positionCopy = new DocumentPosition(this);
            if (!positionCopy.MoveToNextInline())
            {
                return null;
            }

            return positionCopy.GetCurrentInlineBox();
        }

        /// <summary>
        /// The copy lands on the previous span box's first position, because MoveToPreviousSpanBox
        /// calls MoveToFirst.
        /// </summary>
        public SpanLayoutBox GetPreviousSpanBox()
        {
            DocumentPosition positionCopy = new DocumentPosition(this);
            if (!positionCopy.MoveToPreviousSpanBox())
            {
                return null;
            }

            return positionCopy.GetCurrentSpanBox();
        }

        public SpanLayoutBox GetNextSpan()
        {
            DocumentPosition positionCopy = new DocumentPosition(this);
            if (!positionCopy.MoveToNextSpanBox())
            {
                return null;
            }

            return positionCopy.GetCurrentSpanBox();
        }

        public Inline GetPreviousInline()
        {
            DocumentPosition positionCopy = new DocumentPosition(this);
            if (!positionCopy.MoveToPreviousInline())
            {
                return null;
            }

            return positionCopy.GetCurrentInline();
        }

        public Inline GetNextInline()
        {
            DocumentPosition positionCopy = new DocumentPosition(this);
            if (!positionCopy.MoveToNextInline())
            {
                return null;
            }

            return positionCopy.GetCurrentInline();
        }

        public Inline GetCurrentInline()
        {
            InlineLayoutBox inlineBox = this.CurrentPositionHandler.Box as InlineLayoutBox;
            if (inlineBox != null)
            {
                return inlineBox.AssociatedInline;
            }

            return null;
        }

        /// <summary>
        /// The parent of the current paragraph box, such as a table cell box or a section box, or
        /// null when there is no paragraph.
        /// </summary>
        internal LayoutBox GetCurrentBlockLayoutBox()
        {
            ParagraphLayoutBox paragraphBox = this.GetCurrentParagraphBox();
            if (paragraphBox != null)
            {
                return paragraphBox.Parent;
            }

            return null;
        }

        #endregion

        #region Public navigation methods

        /// <summary>
        /// Builds a new walker from the other position's walker, so later moves of either do not
        /// change the other; this position keeps its own documentBox.
        /// </summary>
        public void MoveToPosition(DocumentPosition newPosition)
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker = new PositionHandlerWalker(newPosition.positionHandlerWalker);
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Moves one position forward and selects, in the document, what it moved over; false (and
        /// nothing selected) at the end of the document.
        /// </summary>
        public bool MoveToCharacterForwardExtending()
        {
            DocumentPosition start = new DocumentPosition(this);
            if (!this.MoveToNext())
            {
                return false;
            }

            // start was copied before the move, so the selection covers exactly the position moved
            // over.
            this.documentBox.AssociatedDocument.Selection.SetSelection(start, this);
            return true;
        }

        /// <summary>
        /// Events fire even when MoveToNextInternal returns false at the document end.
        /// </summary>
        public bool MoveToNext()
        {
            this.CallOnPositionChanging();
            bool result = this.MoveToNextInternal();
            this.CallOnPositionChanged(true);
            return result;
        }

        public bool MoveToPrevious()
        {
            this.CallOnPositionChanging();
            bool result = this.MoveToPreviousInternal();
            this.CallOnPositionChanged(true);
            return result;
        }

        public void SetPosition(PointF position)
        {
            this.SetPosition(position, false);
        }

        /// <summary>
        /// Hit-tests a point to a layout box; when nothing is found, nothing changes and no events
        /// fire.
        /// </summary>
        internal void SetPosition(PointF position, bool moveToNextIfOutOfBox)
        {
            LayoutBox positionBox = DocumentPositionLocationHelper.GetLayoutBoxByPosition(position, this.documentBox);
            if (positionBox == null)
            {
                return;
            }

            this.CallOnPositionChanging();

            // Clicking on a line-end symbol places the position before the run of annotation
            // markers just before it. For [text][m1][m2][line end], positionBox becomes m1.
            if (!moveToNextIfOutOfBox && FormattingSymbolLayoutBox.IsLineEndInternal(positionBox as FormattingSymbolLayoutBox))
            {
                LayoutBox preivousBox = DocumentStructureCollection.GetPreviousSibling(positionBox);
                while (preivousBox != null && preivousBox is AnnotationMarkerLayoutBox)
                {
                    positionBox = preivousBox;
                    preivousBox = DocumentStructureCollection.GetPreviousSibling(positionBox);
                }
            }

            this.positionHandlerWalker.Clear();
            this.positionHandlerWalker.CurrentHandler = positionBox.GetPositionHandler();

            SpanBoxPositionHandler handler = this.positionHandlerWalker.CurrentHandler as SpanBoxPositionHandler;
            if (handler != null)
            {
                // MoveToLocation reports whether the point fell inside the span box. If it did
                // not, the position steps one further, except at a cell end, and at a line end
                // unless moveToNextIfOutOfBox is set.
                bool isInTheBoxHandler = handler.MoveToLocation(position);

                FormattingSymbolLayoutBox formattingSymbol = this.GetCurrentSpanBox() as FormattingSymbolLayoutBox;
                bool isEndOfCell = formattingSymbol != null && formattingSymbol.IsEndOfCell;
                
                bool isAtLineEnd = FormattingSymbolLayoutBox.IsLineEndInternal(handler.CurrentSpanBox);

                if (moveToNextIfOutOfBox || !isAtLineEnd)
                {
                    if (!isInTheBoxHandler && !isEndOfCell)
                    {
                        this.MoveToNextInternal();
                    }
                }
            }
            
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Public form: always raises position events.
        /// </summary>
        public void MoveToInline(InlineLayoutBox inlineLayoutBox, int index)
        {
            this.MoveToInline(inlineLayoutBox, index, true);
        }

        /// <summary>
        /// Targets index 0 of the inline's first layout box.
        /// </summary>
        public void MoveToInline(Inline inline)
        {
            this.MoveToInline((InlineLayoutBox)inline.FirstLayoutBox, 0, true);
        }

        /// <summary>
        /// Descends from the element's first layout box to its first leaf, between the changing and
        /// changed events.
        /// </summary>
        public void MoveToStartOfDocumentElement(DocumentElement element)
        {
            this.CallOnPositionChanging();
            LayoutBox elementBox = element.FirstLayoutBox;
            this.positionHandlerWalker.CurrentHandler = elementBox.GetPositionHandler();
            this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }

        public void MoveToEndOfDocumentElement(DocumentElement element)
        {
            this.CallOnPositionChanging();
            this.MoveToEndOfDocumentElementInternal(element);
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Goes to the element's last position and then steps once, so the result is the first
        /// position after the element.
        /// </summary>
        internal void MoveToStartOfNextDocumentElement(DocumentElement element)
        {
            this.CallOnPositionChanging();
            this.MoveToEndOfDocumentElementInternal(element);
            this.MoveToNextInternal();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Descends from the element's last layout box to its last leaf. If that leaf is not an
        /// inline box, it steps back. It then calls MoveToLast so the leaf handler stands on its
        /// last index.
        /// </summary>
        private void MoveToEndOfDocumentElementInternal(DocumentElement element)
        {
            LayoutBox elementBox = element.LastLayoutBox;
            this.positionHandlerWalker.CurrentHandler = elementBox.GetPositionHandler();
            this.positionHandlerWalker.MoveToLastLeafPositionHandler();

            if (!(this.CurrentPositionHandler is InlineBoxPositionHandler))
            {
                this.MoveToPrevious();
            }

            this.positionHandlerWalker.CurrentHandler.MoveToLast();
        }

        /// <summary>
        /// Forward: first index ≥ currentIndex whose character splits, else text.Length. Backward:
        /// last index ≤ currentIndex that splits, else -1. In "foo bar", forward from 1 gives 3 and
        /// backward from 5 gives 3 (the space).
        /// </summary>
        private static int GetIndexOfNextWordSplitChar(string text, int currentIndex, Func<char, bool> shouldSplitCallback, bool forward)
        {
            if (forward)
            {
                for (int i = currentIndex, length = text.Length; i < length; i++)
                {
                    if (shouldSplitCallback(text[i]))
                    {
                        return i;
                    }
                }
            }
            else
            {
                for (int i = currentIndex; i >= 0; i--)
                {
                    if (shouldSplitCallback(text[i]))
                    {
                        return i;
                    }
                }
            }

            if (!forward)
            {
                return -1;
            }

            return text.Length;
        }

        public void MoveToCurrentWordStart()
        {
            this.ValidateHandlerWalkerState();
            this.CallOnPositionChanging();
            this.MoveToCurrentWordStartInternal();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// First steps back over space formatting symbols. In a span longer than one character, it
        /// moves to the nearest split character at or before the current index. For "foo bar" at
        /// index 5 that gives index 3, the space itself. With no split, such as "hello" at index 3,
        /// or a span of one character, it goes to the first leaf of the parent handler.
        /// </summary>
        private void MoveToCurrentWordStartInternal()
        {
            bool tryToMoveToNextWord = false;
            SpanLayoutBox span = this.GetCurrentSpanBox();
            FormattingSymbolLayoutBox formattingSymbol = span as FormattingSymbolLayoutBox;
            bool shouldContinue = true;
            while (shouldContinue && formattingSymbol != null && formattingSymbol.IsSpace)
            {
                shouldContinue = this.MoveToPreviousInternal();
                formattingSymbol = this.GetCurrentSpanBox() as FormattingSymbolLayoutBox;
            }

            span = this.GetCurrentSpanBox();
            if (span != null)
            {
                string text = span.Text;
                SpanBoxPositionHandler handler = (SpanBoxPositionHandler)(this.CurrentPositionHandler);
                if (text.Length > 1)
                {
                    int splitIndex = GetIndexOfNextWordSplitChar(text, handler.CurrentPositionInSpanBox,
                        (character) => !char.IsLetterOrDigit(character), false);
                    if (splitIndex >= 0 && splitIndex <= handler.CurrentPositionInSpanBox)
                    {
                        handler.CurrentPositionInSpanBox = splitIndex;
                    }
                    else
                    {
                        tryToMoveToNextWord = true;
                    }
                }
                else
                {
                    tryToMoveToNextWord = true;
                }
            }
            else
            {
                tryToMoveToNextWord = true;
            }

            if (tryToMoveToNextWord)
            {
                this.positionHandlerWalker.MoveUp();
                this.positionHandlerWalker.CurrentHandler.MoveToFirst();
                this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            }
        }

        /// <summary>
        /// Moves forward to the first split character at or after the index, for example "foo bar"
        /// from 1 to 3. With none, the parent handler, which the cast requires to be a
        /// WordPositionHandler, moves to its last non-formatting child, and the walker descends to
        /// that child's first leaf.
        /// </summary>
        public void MoveToCurrentWordEnd()
        {
            this.ValidateHandlerWalkerState();
            this.CallOnPositionChanging();
            bool tryToMoveToNextWord = false;

            SpanLayoutBox span = this.GetCurrentSpanBox();
            if (span != null)
            {
                string text = span.Text;
                if (text.Length > 1)
                {
                    SpanBoxPositionHandler handler = (SpanBoxPositionHandler)(this.CurrentPositionHandler);
                    int splitIndex = GetIndexOfNextWordSplitChar(span.Text, handler.CurrentPositionInSpanBox,
                        (character) => !char.IsLetterOrDigit(character), true);
                    if (splitIndex < text.Length)
                    {
                        handler.CurrentPositionInSpanBox = splitIndex;
                    }
                    else
                    {
                        tryToMoveToNextWord = true;
                    }
                }
                else
                {
                    tryToMoveToNextWord = true;
                }
            }
            else
            {
                tryToMoveToNextWord = true;
            }

            if (tryToMoveToNextWord)
            {
                this.positionHandlerWalker.MoveUp();
                WordPositionHandler wordHandler = (WordPositionHandler)(this.positionHandlerWalker.CurrentHandler);
                wordHandler.MoveToLastNonFormatting();
                this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            }

            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Looks from index + 1 for punctuation, meaning a character that is neither whitespace nor
        /// a letter or digit. "foo, bar" at 0 moves to 3 (the comma) and returns true. Without
        /// punctuation, the parent handler goes to its last child and the position steps once past
        /// it.
        /// </summary>
        public bool MoveToNextWordStart()
        {
            this.ValidateHandlerWalkerState();
            this.CallOnPositionChanging();
            bool tryToMoveToNextWord = false;
            bool result = false;

            SpanLayoutBox span = this.GetCurrentSpanBox();
            if (span != null)
            {
                string text = span.Text;
                if (text.Length > 1)
                {
                    SpanBoxPositionHandler handler = (SpanBoxPositionHandler)(this.CurrentPositionHandler);
                    int splitIndex = GetIndexOfNextWordSplitChar(span.Text, handler.CurrentPositionInSpanBox + 1,
                        (character) => !char.IsWhiteSpace(character) && !char.IsLetterOrDigit(character), true);
                    if (splitIndex > handler.CurrentPositionInSpanBox && splitIndex < text.Length)
                    {
                        handler.CurrentPositionInSpanBox = splitIndex;
                        result = true;
                    }
                    else
                    {
                        tryToMoveToNextWord = true;
                    }
                }
                else
                {
                    tryToMoveToNextWord = true;
                }
            }
            else
            {
                tryToMoveToNextWord = true;
            }

            if (tryToMoveToNextWord)
            {
                this.positionHandlerWalker.MoveUp();
                this.positionHandlerWalker.CurrentHandler.MoveToLast();
                result = this.MoveToNextInternal();
            }

            this.CallOnPositionChanged(true);
            return result;
        }

        /// <summary>
        /// Goes to the current word start, steps back once, then goes to that word's start. At the
        /// document start it returns false and stays at the current word's start.
        /// </summary>
        public bool MoveToPreviousWordStart()
        {
            this.ValidateHandlerWalkerState();
            this.CallOnPositionChanging();
            this.MoveToCurrentWordStartInternal();

            bool result = this.MoveToPreviousInternal();
            if (result)
            {
                this.MoveToCurrentWordStartInternal();
            }

            this.CallOnPositionChanged(true);
            return result;
        }

        /// <summary>
        /// From an inline leaf it first climbs to the parent handler. The loop therefore runs at
        /// least once and passes the current box even when that box is a span. It returns false if
        /// the document end is reached first.
        /// </summary>
        public bool MoveToNextSpanBox()
        {
            bool result = false;

            InlineBoxPositionHandler inlineBoxHandler = this.positionHandlerWalker.CurrentHandler as InlineBoxPositionHandler;

            this.CallOnPositionChanging();
            if (inlineBoxHandler != null)
            {
                this.positionHandlerWalker.MoveUp();
            }

            while (!(this.positionHandlerWalker.CurrentHandler is SpanBoxPositionHandler))
            {
                result = this.MoveToNextInternal();
                if (!result)
                {
                    break;
                }
            }

            this.CallOnPositionChanged(true);
            return result;
        }

        public bool MoveToPreviousSpanBox()
        {
            bool result = false;
            InlineBoxPositionHandler inlineBoxHandler = this.positionHandlerWalker.CurrentHandler as InlineBoxPositionHandler;

            this.CallOnPositionChanging();
            if (inlineBoxHandler != null)
            {
                this.positionHandlerWalker.MoveUp();
            }

            while (!(this.positionHandlerWalker.CurrentHandler is SpanBoxPositionHandler))
            {
                result = this.MoveToPreviousInternal();
                if (!result)
                {
                    break;
                }
            }

            // MoveToPreviousInternal lands on a span's last leaf, so MoveToFirst puts the position
            // at the span's first index.
            if (result)
            {
                ((SpanBoxPositionHandler)this.positionHandlerWalker.CurrentHandler).MoveToFirst();
            }

            this.CallOnPositionChanged(true);
            return result;
        }

        public bool MoveToNextInline()
        {
            PositionHandler currentHandler = this.positionHandlerWalker.CurrentHandler;

            this.CallOnPositionChanging();
            // Climbing first makes MoveToNextInternal leave the whole current box rather than step
            // one character inside it.
            if (currentHandler is InlineBoxPositionHandler)
            {
                this.positionHandlerWalker.MoveUp();
            }

            bool result = this.MoveToNextInternal();

            this.CallOnPositionChanged(true);
            return result;
        }

        public bool MoveToPreviousInline()
        {
            PositionHandler currentHandler = this.positionHandlerWalker.CurrentHandler;

            this.CallOnPositionChanging();
            if (currentHandler.Box is InlineLayoutBox)
            {
                this.positionHandlerWalker.MoveUp();
            }

            bool result = this.MoveToPreviousInternal();
            // Lands at the start of the previous box rather than its end, when its handler can
            // still move back.
            if (result && this.positionHandlerWalker.CurrentHandler.CanMoveToPrevious)
            {
                this.positionHandlerWalker.CurrentHandler.MoveToFirst();
            }

            this.CallOnPositionChanged(true);
            return result;
        }

        /// <summary>
        /// Walks back until the inline box's LineInfo changes or the document start is reached,
        /// then steps forward once onto the line's first position. It always returns true.
        /// </summary>
        public bool MoveToCurrentLineStart()
        {
            this.CallOnPositionChanging();
            InlineLayoutBox currentBox = this.GetCurrentInlineBox();
            
            InlineLayoutBox previousBox = currentBox;
            bool hasMoved = true;
            while (hasMoved && previousBox.LineInfo == currentBox.LineInfo)
            {
                hasMoved = this.MoveToPreviousInternal();
                previousBox = this.GetCurrentInlineBox();
            }

            if (previousBox == null || previousBox.LineInfo != currentBox.LineInfo)
            {
                // The snapshot is taken again at the spot on the previous line, so the validation
                // callback sees this last step as a forward move.
                this.TrackPreviousPosition();
                this.MoveToNextInternal();
            }
            
            this.CallOnPositionChanged(true);
            return true;
        }

        /// <summary>
        /// Mirror of MoveToCurrentLineStart: walks forward past the line, then steps back once onto
        /// its last position.
        /// </summary>
        public bool MoveToCurrentLineEnd()
        {
            this.CallOnPositionChanging();
            InlineLayoutBox currentBox = this.GetCurrentInlineBox();

            InlineLayoutBox nextBox = currentBox;
            bool hasMoved = true;
            while (hasMoved && nextBox.LineInfo == currentBox.LineInfo)
            {
                hasMoved = this.MoveToNextInternal();
                nextBox = this.GetCurrentInlineBox();
            }

            if (nextBox == null || nextBox.LineInfo != currentBox.LineInfo)
            {
                this.TrackPreviousPosition();
                this.MoveToPreviousInternal();
            }

            this.CallOnPositionChanged(true);
            return true;
        }

        /// <summary>
        /// Passes false to CallOnPositionChanged, so lastCursorInitLocation keeps the column that
        /// later vertical moves aim at.
        /// </summary>
        public bool MoveUp()
        {
            this.CallOnPositionChanging();
            bool result = this.verticalNavigator.MoveUp();
            this.CallOnPositionChanged(false);
            return result;
        }

        public bool MoveDown()
        {
            this.CallOnPositionChanging();
            bool result = this.verticalNavigator.MoveDown();
            this.CallOnPositionChanged(false);
            return result;
        }

        /// <summary>
        /// Hit-tests the point offset vertically from the current Location. Unlike MoveUp, it
        /// raises its own events through SetPosition and updates lastCursorInitLocation.
        /// </summary>
        public void MoveVertically(float verticalOffset)
        {
            PointF newPosition = new PointF(this.Location.X, this.Location.Y);
            newPosition.Y += verticalOffset;
            this.SetPosition(newPosition);
        }

        /// <summary>
        /// Climbs to the nearest paragraph box handler, jumps to that paragraph's last layout
        /// fragment, and descends to its last leaf.
        /// </summary>
        public void MoveToLastPositionInParagraph()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is ParagraphLayoutBox);

            ParagraphLayoutBox paragraphBox = this.positionHandlerWalker.CurrentHandler.Box as ParagraphLayoutBox;
            if (paragraphBox != null)
            {
                paragraphBox = this.GetLastParagraphBox(paragraphBox);
                this.positionHandlerWalker.CurrentHandler = paragraphBox.GetPositionHandler();
            }

            this.positionHandlerWalker.MoveToLastLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Jumps to the paragraph's first layout fragment via AssociatedParagraph.FirstLayoutBox
        /// before descending.
        /// </summary>
        public void MoveToFirstPositionInParagraph()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is ParagraphLayoutBox);

            ParagraphLayoutBox paragraphBox = this.positionHandlerWalker.CurrentHandler.Box as ParagraphLayoutBox;
            if (paragraphBox != null)
            {
                paragraphBox = (ParagraphLayoutBox)paragraphBox.AssociatedParagraph.FirstLayoutBox;
                this.positionHandlerWalker.CurrentHandler = paragraphBox.GetPositionHandler();
            }

            this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }
        
        /// <summary>
        /// Last leaf of the paragraph's last fragment, then one step forward into whatever follows.
        /// </summary>
        public void MoveToFirstPositionInNextParagraph()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is ParagraphLayoutBox);

            ParagraphLayoutBox paragraphBox = this.positionHandlerWalker.CurrentHandler.Box as ParagraphLayoutBox;
            if (paragraphBox != null)
            {
                paragraphBox = this.GetLastParagraphBox(paragraphBox);
                this.positionHandlerWalker.CurrentHandler = paragraphBox.GetPositionHandler();
                this.positionHandlerWalker.MoveToLastLeafPositionHandler();
                this.MoveToNextInternal();
            }
            else
            {
                this.positionHandlerWalker.MoveToLastLeafPositionHandler();
            }

            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Looks for the paragraph box before the current paragraph's first fragment and jumps to
        /// the start of that paragraph. With none, it stays at the start of the current paragraph.
        /// </summary>
        public void MoveToFirstPositionInPreviousParagraph()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is ParagraphLayoutBox);

            ParagraphLayoutBox paragraphBox = this.positionHandlerWalker.CurrentHandler.Box as ParagraphLayoutBox;
            if (paragraphBox != null)
            {
                paragraphBox = (ParagraphLayoutBox)paragraphBox.AssociatedParagraph.FirstLayoutBox;
                ParagraphLayoutBox previousParagraph = DocumentStructureCollection.GetPreviousElementOfSameType(paragraphBox) as ParagraphLayoutBox;
                if (previousParagraph != null)
                {
                    paragraphBox = (ParagraphLayoutBox)previousParagraph.AssociatedParagraph.FirstLayoutBox;
                }

                this.positionHandlerWalker.CurrentHandler = paragraphBox.GetPositionHandler();
            }

            this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Goes to the last leaf of the paragraph box found before the current paragraph's first
        /// fragment. With none, it goes to the start of the current paragraph.
        /// </summary>
        public void MoveToLastPositionInPreviousParagraph()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is ParagraphLayoutBox);

            ParagraphLayoutBox paragraphBox = this.positionHandlerWalker.CurrentHandler.Box as ParagraphLayoutBox;
            if (paragraphBox != null)
            {
                paragraphBox = (ParagraphLayoutBox)paragraphBox.AssociatedParagraph.FirstLayoutBox;
                ParagraphLayoutBox previousParagraph = DocumentStructureCollection.GetPreviousElementOfSameType(paragraphBox) as ParagraphLayoutBox;
                if (previousParagraph != null)
                {
                    this.positionHandlerWalker.CurrentHandler = previousParagraph.GetPositionHandler();
                    this.positionHandlerWalker.MoveToLastLeafPositionHandler();
                }
                else
                {
                    this.positionHandlerWalker.CurrentHandler = paragraphBox.GetPositionHandler();
                    this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
                }
            }
            else
            {
                this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            }

            this.CallOnPositionChanged(true);
        }
        
        /// <summary>
        /// MoveUpUntil stops at the first table cell box met while climbing, so the innermost
        /// enclosing cell is used.
        /// </summary>
        public void MoveToFirstPositionInTableCell()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is TableCellLayoutBox);

            TableCellLayoutBox cellBox = this.positionHandlerWalker.CurrentHandler.Box as TableCellLayoutBox;
            if (cellBox != null)
            {
                cellBox = (TableCellLayoutBox)cellBox.AssociatedDocumentElement.FirstLayoutBox;
                this.positionHandlerWalker.CurrentHandler = cellBox.GetPositionHandler();
            }

            this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Uses the cell's last layout box, found with GetLastCellBox, before descending to its
        /// last leaf.
        /// </summary>
        public void MoveToLastPositionInTableCell()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is TableCellLayoutBox);

            TableCellLayoutBox cellBox = this.positionHandlerWalker.CurrentHandler.Box as TableCellLayoutBox;
            if (cellBox != null)
            {
                cellBox = this.GetLastCellBox(cellBox);
                this.positionHandlerWalker.CurrentHandler = cellBox.GetPositionHandler();
            }

            this.positionHandlerWalker.MoveToLastLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Climbs to the document box handler and steps once from there. The document box's
        /// children are what MoveToPage counts as pages.
        /// </summary>
        public void MoveToFirstPositionOnNextPage()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is DocumentLayoutBox);

            this.MoveToNextInternal();
            this.CallOnPositionChanged(true);
        }

        public void MoveToLastPositionOnPreviousPage()
        {
            this.CallOnPositionChanging();
            this.positionHandlerWalker.MoveUpUntil(handler => handler.Box is DocumentLayoutBox);

            this.MoveToPreviousInternal();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Takes a 1-based number, clamped to the pages present. With 3 pages, 0 becomes -1 and
        /// then page index 0, and 10 becomes 9 and then page index 2.
        /// </summary>
        public void MoveToPage(int pageNumber)
        {
            this.CallOnPositionChanging();

            pageNumber -= 1;
            pageNumber = Math.Min(pageNumber, this.documentBox.ChildLayoutBoxes.Count - 1);
            pageNumber = Math.Max(pageNumber, 0);

            LayoutBox page = this.documentBox.ChildLayoutBoxes.First;
            for (int i = 0; i < pageNumber; i++)
            {
                page = DocumentStructureCollection.GetNextSibling(page);
            }

            this.positionHandlerWalker.CurrentHandler = page.GetPositionHandler();
            this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Climbs to the topmost handler, sets it to its first child, and descends to the first
        /// leaf.
        /// </summary>
        public void MoveToFirstPositionInDocument()
        {
            this.CallOnPositionChanging();

            while (this.positionHandlerWalker.CanMoveUp)
            {
                this.positionHandlerWalker.MoveUp();
            }

            this.positionHandlerWalker.CurrentHandler.MoveToFirst();
            this.positionHandlerWalker.MoveToFirstLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }

        public void MoveToLastPositionInDocument()
        {
            this.CallOnPositionChanging();

            while (this.positionHandlerWalker.CanMoveUp)
            {
                this.positionHandlerWalker.MoveUp();
            }

            this.positionHandlerWalker.CurrentHandler.MoveToLast();
            this.positionHandlerWalker.MoveToLastLeafPositionHandler();
            this.CallOnPositionChanged(true);
        }

        /// <summary>
        /// Among enclosing annotation ranges that skip positions, picks the end with the greatest
        /// hierarchical index and moves onto it, raising position events. It returns false when no
        /// such range encloses the position.
        /// </summary>
        internal bool MoveToSkipPositionsRangeEnd()
        {
            Inline inline = this.GetCurrentInline();
            AnnotationRangeEnd annotationRangeEnd =
                this.DocumentBox.AssociatedDocument.GetContainingAnnotationRanges<AnnotationRangeStart>(inline,
                    annotationRange => annotationRange.SkipPositionsInRange, false)
                .Select(annotationRange => annotationRange.End)
                .OrderByDescending(e => HierarchicalIndex.GetHierarchicalIndexByBox(e.FirstLayoutBox, 0)).FirstOrDefault();

            if (annotationRangeEnd == null)
            {
                return false;
            }

            this.MoveToInline(annotationRangeEnd);
            return true;
        }

        /// <summary>
        /// Moves to the start of the first enclosing range that skips positions, as returned by
        /// GetContainingAnnotationRanges.
        /// </summary>
        internal bool MoveToSkipPositionsRangeStart()
        {
            Inline inline = this.GetCurrentInline();
            AnnotationRangeStart annotationRangeStart =
                this.DocumentBox.AssociatedDocument.GetContainingAnnotationRanges<AnnotationRangeStart>(inline,
                        annotationRange => annotationRange.SkipPositionsInRange, false)
                    .FirstOrDefault();
            if (annotationRangeStart == null)
            {
                return false;
            }

            this.MoveToStartOfDocumentElement(annotationRangeStart);
            return true;
        }
        #endregion

        #region Additional functionality

        /// <summary>
        /// Equality is handler equality; the root document boxes are not compared.
        /// </summary>
        public override bool Equals(object obj)
        {
            DocumentPosition other = obj as DocumentPosition;
            if (other == null)
            {
                return false;
            }

            PositionHandler thisHandler = this.positionHandlerWalker.CurrentHandler;
            PositionHandler otherHandler = other.positionHandlerWalker.CurrentHandler;

            return thisHandler != null ? thisHandler.Equals(otherHandler) : otherHandler == null;
        }

        public static bool operator ==(DocumentPosition position1, DocumentPosition position2)
        {
            if (object.ReferenceEquals(position1, position2))
            {
                return true;
            }
            // Exactly one side null means not equal; both null was already caught by the reference
            // check.
            if (object.ReferenceEquals(position1, null) ^ object.ReferenceEquals(position2, null))
            {
                return false;
            }

            return position1.Equals(position2);
        }

        public static bool operator !=(DocumentPosition position1, DocumentPosition position2)
        {
            return !(position1 == position2);
        }

        /// <summary>
        /// Hashes the same handler that Equals compares, so equal positions give equal hashes.
        /// </summary>
        public override int GetHashCode()
        {
            if (this.CurrentPositionHandler == null)
            {
                return 0;
            }

            return this.CurrentPositionHandler.GetHashCode();
        }

        /// <summary>
        /// A null left side is never greater. A null right side gives CompareTo 1, so any position
        /// is greater than null.
        /// </summary>
        public static bool operator >(DocumentPosition position1, DocumentPosition position2)
        {
            if (position1 == null)
            {
                return false;
            }

            return position1.CompareTo(position2) > 0;
        }

        public static bool operator <(DocumentPosition position1, DocumentPosition position2)
        {
            if (position1 == null)
            {
                return false;
            }

            return position1.CompareTo(position2) < 0;
        }

        /// <summary>
        /// Checks == first, so null &gt;= null is true.
        /// </summary>
        public static bool operator >=(DocumentPosition position1, DocumentPosition position2)
        {
            return position1 == position2 || position1 > position2;
        }

        public static bool operator <=(DocumentPosition position1, DocumentPosition position2)
        {
            return position1 == position2 || position1 < position2;
        }
        
        public override string ToString()
        {
            if (this.CurrentPositionHandler != null)
            {
                return this.CurrentPositionHandler.ToString();
            }

            return "Position not initialized";
        }
        
        /// <summary>
        /// On the same box it compares indexes in the span, so index 5 against index 2 gives 3.
        /// Otherwise it compares the hierarchical indexes of the two boxes' starts.
        /// </summary>
        public int CompareTo(DocumentPosition other)
        {
            if (other == null)
            {
                return 1;
            }

            LayoutBox box1 = this.GetCurrentInlineBox();
            LayoutBox box2 = other.GetCurrentInlineBox();

            if (object.ReferenceEquals(box1, box2))
            {
                return this.GetCurrentPositionInSpan() - other.GetCurrentPositionInSpan();
            }

            HierarchicalIndex p1 = HierarchicalIndex.GetHierarchicalIndexByBox(box1, 0);
            HierarchicalIndex p2 = HierarchicalIndex.GetHierarchicalIndexByBox(box2, 0);

            return p1.CompareTo(p2);
        }

        /// <summary>
        /// Runs Dispose so the subscriptions are dropped even when Dispose was never called.
        /// </summary>
        ~DocumentPosition()
        {
            this.Dispose();
        }

        /// <summary>
        /// Releases all resources used by the <see cref="DocumentPosition"/>.
        /// </summary>
        public void Dispose()
        {
            if (!this.disposed)
            {
                lock (this.lockObject)
                {
                    if (!this.disposed)
                    {
                        // The detach helpers check the disposed flag themselves, so they must run
                        // before it is set, or they would do nothing.
                        this.UnsubscribeFromInlineBoxEvents();
                        this.DetachPresentationChangedWeakEventHandler();
                        this.structureChangingWeakEventHandler = null;
                        this.structureChangedWeakEventHandler = null;
                        this.presentationChangedWeakEventHandler = null;
                        this.disposed = true;
                    }

                    // Called on each Dispose call that sees the flag unset on the first check.
                    GC.SuppressFinalize(this);
                }
            }
        }

        #endregion

        #region Helper classes
        /// <summary>
        /// Moves the owning position by lines and table rows, changing its walker directly without
        /// events. The outer MoveUp and MoveDown raise those events. It then seeks the X stored in
        /// lastCursorInitLocation.
        /// </summary>
        private class VerticalNavigator
        {
            private readonly DocumentPosition position;

            public VerticalNavigator(DocumentPosition position)
            {
                this.position = position;
            }
            
            /// <summary>
            /// Tries the next line first and, failing that, the row or element below the table
            /// cell; afterwards it walks along the line to the stored X.
            /// </summary>
            public bool MoveDown()
            {
                if (!(this.MoveToFirstPositionOfNextLine() || this.MoveToBelowTableCellBox()))
                {
                    return false;
                }

                this.MoveToHorizontalOffsetOfLastCursorLocationUsingMoveToNext();
                return true;
            }

            public bool MoveUp()
            {
                if (!(this.MoveToLastPositionOnPreviousLine() || this.MoveToAboveTableCellBox()))
                {
                    return false;
                }

                this.MoveToHorizontalOffsetOfLastCursorLocationUsingMoveToPrevious();
                return true;
            }

            /// <summary>
            /// Handles the case where the next line is not reachable by walking. If the paragraph's
            /// next sibling is a table, the walker goes to the table's first box. Inside a cell it
            /// goes to the row below the cell's span, or to the element after the table. Otherwise
            /// it restores the start and returns false.
            /// </summary>
            private bool MoveToBelowTableCellBox()
            {
                DocumentPosition startPosition = new DocumentPosition(this.position);

                DocumentElement nextElement =
                    this.position.GetCurrentParagraphBox().AssociatedParagraph.NextSibling;
                if (nextElement != null && nextElement is Table)
                {
                    this.position.positionHandlerWalker = new PositionHandlerWalker(nextElement.FirstLayoutBox);
                }
                else
                {
                    TableCellLayoutBox cellBox = this.position.GetCurrentTableCellBox();
                    if (cellBox != null)
                    {
                        // Skips the rows that the cell spans: a cell at grid row 2 with RowSpan 2
                        // continues at row 4.
                        int moveToRowIndex = cellBox.AssociatedTableCell.GridRowIndex + cellBox.AssociatedTableCell.RowSpan;

                        Table table = cellBox.AssociatedTableCell.Row.Table;
                        if (moveToRowIndex < table.Rows.Count)
                        {
                            TableRow cellRow = table.Rows.First(r => r.GridRowIndex == moveToRowIndex);
                            this.position.positionHandlerWalker = new PositionHandlerWalker(cellRow.FirstLayoutBox);
                        }
                        else
                        {
                            this.position.positionHandlerWalker = new PositionHandlerWalker(table.NextSibling.FirstLayoutBox);
                        }
                    }
                    else
                    {
                        this.position.positionHandlerWalker = new PositionHandlerWalker(startPosition.positionHandlerWalker);
                        return false;
                    }
                }

                // Checked before descending: when the target is a paragraph handler, no column
                // search is needed. A row target instead picks the cell under the stored X.
                bool movedToCellParagraph = this.position.CurrentPositionHandler is ParagraphPositionHandler;

                this.position.positionHandlerWalker.MoveToFirstLeafPositionHandler();
                if (!movedToCellParagraph)
                {
                    TableRowLayoutBox targetCellRowBox = this.position.GetCurrentTableRowBox();
                    if (targetCellRowBox != null)
                    {
                        this.MoveToTableCellOnLastCursorLocation(targetCellRowBox.AssociatedTableRow, true);
                    }
                }

                return true;
            }

            /// <summary>
            /// Mirror of MoveToBelowTableCellBox, using the row at GridRowIndex − 1 or the element
            /// before the table. It returns false when the table has no previous sibling.
            /// </summary>
            private bool MoveToAboveTableCellBox()
            {
                DocumentPosition startPosition = new DocumentPosition(this.position);

                DocumentElement previousElement =
                    this.position.GetCurrentParagraphBox().AssociatedParagraph.PreviousSibling;
                if (previousElement != null && previousElement is Table)
                {
                    this.position.positionHandlerWalker = new PositionHandlerWalker(previousElement.LastLayoutBox);
                }
                else
                {
                    TableCellLayoutBox cellBox = this.position.GetCurrentTableCellBox();
                    if (cellBox != null)
                    {
                        int moveToRowIndex = cellBox.AssociatedTableCell.GridRowIndex - 1;

                        Table table = cellBox.AssociatedTableCell.Row.Table;
                        if (moveToRowIndex >= 0)
                        {
                            TableRow cellRow = table.Rows.First(r => r.GridRowIndex == moveToRowIndex);
                            this.position.positionHandlerWalker = new PositionHandlerWalker(cellRow.LastLayoutBox);
                        }
                        else if (table.PreviousSibling != null)
                        {
                            this.position.positionHandlerWalker = new PositionHandlerWalker(table.PreviousSibling.LastLayoutBox);
                        }
                        else
                        {
                            this.position.positionHandlerWalker = new PositionHandlerWalker(startPosition.positionHandlerWalker);
                            return false;
                        }
                    }
                    else
                    {
                        this.position.positionHandlerWalker = new PositionHandlerWalker(startPosition.positionHandlerWalker);
                        return false;
                    }
                }

                bool movedToCellParagraph = this.position.CurrentPositionHandler is ParagraphPositionHandler;

                this.position.positionHandlerWalker.MoveToLastLeafPositionHandler();
                if (!movedToCellParagraph)
                {
                    TableRowLayoutBox targetCellRowBox = this.position.GetCurrentTableRowBox();
                    // When the last leaf reached is a cell box itself, its parent is taken as the
                    // row.
                    if (targetCellRowBox == null &&
                        this.position.CurrentPositionHandler.Box is TableCellLayoutBox)
                    {
                        targetCellRowBox = (TableRowLayoutBox)this.position.CurrentPositionHandler.Box.Parent;
                    }

                    if (targetCellRowBox != null)
                    {
                        this.MoveToTableCellOnLastCursorLocation(targetCellRowBox.AssociatedTableRow, false);
                    }
                }

                return true;
            }

            /// <summary>
            /// Going down enters the chosen cell at its first leaf. Going up enters it at the last
            /// leaf of its last non-empty layout box.
            /// </summary>
            private void MoveToTableCellOnLastCursorLocation(TableRow fromTableRow, bool forward)
            {
                TableCell cell = this.GetTableCellOnLastCursorLocation(fromTableRow, forward);
                if (forward)
                {
                    this.position.positionHandlerWalker = new PositionHandlerWalker(cell.FirstLayoutBox);
                    this.position.positionHandlerWalker.MoveToFirstLeafPositionHandler();
                }
                else
                {
                    TableCellLayoutBox lastNonEmptyCellBox = cell.GetLastNonEmptyLayoutBox();
                    this.position.positionHandlerWalker = new PositionHandlerWalker(lastNonEmptyCellBox);
                    this.position.positionHandlerWalker.MoveToLastLeafPositionHandler();
                }
            }

            /// <summary>
            /// Collects the cells intersecting the row plus the row's own cells and scans them by
            /// column, ascending going down and descending going up. It returns the first cell
            /// whose first box spans the stored X, with the left edge exclusive and the right
            /// inclusive. With cells at [0,100] and [100,200], X 100 picks the first. Otherwise it
            /// returns the last cell scanned.
            /// </summary>
            private TableCell GetTableCellOnLastCursorLocation(TableRow tableRow, bool forward)
            {
                List<TableCell> cells = tableRow.Table.GetCellsIntersectingWithRow(tableRow);
                foreach (TableCell c in tableRow.Cells)
                {
                    cells.Add(c);
                }

                IEnumerable<TableCell> cellOrder = forward ? cells.OrderBy(tableCell => tableCell.GridColumnIndex) :
                                                             cells.OrderByDescending(tableCell => tableCell.GridColumnIndex);

                TableCell closestBefore = null;
                foreach (TableCell cell in cellOrder)
                {
                    RectangleF cellBounds = cell.FirstLayoutBox.ControlBoundingRectangle;

                    if (cellBounds.Left < this.position.lastCursorInitLocation.X && this.position.lastCursorInitLocation.X <= cellBounds.Right)
                    {
                        return cell;
                    }

                    closestBefore = cell;
                }

                return closestBefore;
            }
            
            /// <summary>
            /// Steps forward while the distance to the stored X keeps shrinking on the starting
            /// line, then steps back once. Targeting 50 over positions at X 10, 30, 45, 60 gives
            /// distances 40, 20, 5, 10; at 60 the distance grows, so the position returns to 45.
            /// </summary>
            private void MoveToHorizontalOffsetOfLastCursorLocationUsingMoveToNext()
            {
                ParagraphLineInfo currentLine = this.position.GetCurrentInlineBox().LineInfo;
                float minDifference = float.MaxValue;
                bool movedAtLeastOneStep = false;
                while (true)
                {
                    float currentDifference = Math.Abs(this.position.Location.X - this.position.lastCursorInitLocation.X);
                    if (currentDifference < minDifference &&
                        currentLine == this.position.GetCurrentInlineBox().LineInfo)
                    {
                        minDifference = currentDifference;
                    }
                    else
                    {
                        if (movedAtLeastOneStep)
                        {
                            this.position.MoveToPreviousInternal();
                            break;
                        }
                        else
                        {
                            break;
                        }
                    }

                    movedAtLeastOneStep = this.position.MoveToNextInternal();
                    if (!movedAtLeastOneStep)
                    {
                        break;
                    }
                }
            }

            /// <summary>
            /// Mirror of the forward search, stepping back and correcting with one step forward.
            /// </summary>
            private void MoveToHorizontalOffsetOfLastCursorLocationUsingMoveToPrevious()
            {
                ParagraphLineInfo currentLine = this.position.GetCurrentInlineBox().LineInfo;
                float minDifference = float.MaxValue;
                bool movedAtLeastOneStep = false;
                while (true)
                {
                    float currentDifference = Math.Abs(this.position.Location.X - this.position.lastCursorInitLocation.X);
                    if (currentDifference < minDifference &&
                        currentLine == this.position.GetCurrentInlineBox().LineInfo)
                    {
                        minDifference = currentDifference;
                    }
                    else
                    {
                        if (movedAtLeastOneStep)
                        {
                            this.position.MoveToNextInternal();
                            break;
                        }
                        else
                        {
                            break;
                        }
                    }

                    movedAtLeastOneStep = this.position.MoveToPreviousInternal();
                    if (!movedAtLeastOneStep)
                    {
                        break;
                    }
                }
            }

            /// <summary>
            /// Takes the walker from the found position, so the owning position moves only when a
            /// next line exists.
            /// </summary>
            private bool MoveToFirstPositionOfNextLine()
            {
                DocumentPosition next = this.GetFirstPositionOnNextLine();
                if (next != null)
                {
                    this.position.positionHandlerWalker = new PositionHandlerWalker(next.positionHandlerWalker);
                    return true;
                }

                return false;
            }
            
            private bool MoveToLastPositionOnPreviousLine()
            {
                DocumentPosition previous = this.GetLastPositionOnPreviousLine();
                if (previous != null)
                {
                    this.position.positionHandlerWalker = new PositionHandlerWalker(previous.positionHandlerWalker);
                    return true;
                }

                return false;
            }

            /// <summary>
            /// Walks a copy back until the LineInfo changes, landing on the previous line's last
            /// position. It returns null in three cases: the box reached has a greater TreeLevel
            /// than the start, the walk crossed into another cell at the same level, or it never
            /// left the line. In those cases MoveUp falls back to MoveToAboveTableCellBox.
            /// </summary>
            private DocumentPosition GetLastPositionOnPreviousLine()
            {
                DocumentPosition positionCopy = new DocumentPosition(this.position);
                bool movedAtLeastOneStep = true;

                InlineLayoutBox startBox = positionCopy.GetCurrentInlineBox();
                InlineLayoutBox nextBox = startBox;
                TableCellLayoutBox startCell = positionCopy.GetCurrentTableCellBox();
                int treeLevel = positionCopy.positionHandlerWalker.CurrentHandler.Box.TreeLevel;
                while (movedAtLeastOneStep && nextBox.LineInfo == startBox.LineInfo)
                {
                    movedAtLeastOneStep = positionCopy.MoveToPreviousInternal();
                    nextBox = positionCopy.GetCurrentInlineBox();
                }
                int nextTreeLevel = positionCopy.positionHandlerWalker.CurrentHandler.Box.TreeLevel;

                if (nextTreeLevel > treeLevel)
                {
                    return null;
                }

                TableCellLayoutBox endCell = positionCopy.GetCurrentTableCellBox();
                if (startCell != null && endCell != null &&
                    startCell.AssociatedTableCell != endCell.AssociatedTableCell &&
                    startCell.TreeLevel == endCell.TreeLevel)
                {
                    return null;
                }

                if (nextBox == null || nextBox.LineInfo == startBox.LineInfo)
                {
                    return null;
                }

                return positionCopy;
            }

            /// <summary>
            /// Forward mirror of GetLastPositionOnPreviousLine, with the same three rejections,
            /// landing on the next line's first position.
            /// </summary>
            private DocumentPosition GetFirstPositionOnNextLine()
            {
                DocumentPosition positionCopy = new DocumentPosition(this.position);
                bool movedAtLeastOneStep = true;

                InlineLayoutBox startBox = positionCopy.GetCurrentInlineBox();
                InlineLayoutBox nextBox = startBox;
                TableCellLayoutBox startCell = positionCopy.GetCurrentTableCellBox();
                int treeLevel = positionCopy.positionHandlerWalker.CurrentHandler.Box.TreeLevel;
                while (movedAtLeastOneStep && nextBox.LineInfo == startBox.LineInfo)
                {
                    movedAtLeastOneStep = positionCopy.MoveToNextInternal();
                    nextBox = positionCopy.GetCurrentInlineBox();
                }

                int nextTreeLevel = positionCopy.positionHandlerWalker.CurrentHandler.Box.TreeLevel;
                if (nextTreeLevel > treeLevel)
                {
                    return null;
                }

                TableCellLayoutBox endCell = positionCopy.GetCurrentTableCellBox();
                if (startCell != null && endCell != null &&
                    startCell.AssociatedTableCell != endCell.AssociatedTableCell &&
                    startCell.TreeLevel == endCell.TreeLevel)
                {
                    return null;
                }

                if (nextBox == null || nextBox.LineInfo == startBox.LineInfo)
                {
                    return null;
                }

                return positionCopy;
            }
        }
        #endregion
    }
}
