/*
 * Turns mouse and touch presses, moves and releases over a rich-text document into caret moves,
 * selections and drag-to-move gestures. A press starts tracking and is timed against the previous
 * one: repeated clicks select a word or paragraph, a click on an image selects that image, and a
 * click inside the selection defers the caret move to release. Moving past a small threshold turns
 * tracking into select-dragging, which extends the selection, or move-dragging, which tracks a
 * drop position shown by the presenter. Release either places the deferred caret or finishes the
 * drag and raises SelectionDragged, then clears the state flags.
 */
using System;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.RichTextEditor;
using Point = Telerik.WinControls.RichTextEditor.UI.Point;

namespace Telerik.WinForms.Documents.Selection
{
	public class MouseSelectionHandler
	{
		private RadDocument	        document;
		private IDocumentEditorPresenter	presenter;

		/// <summary>
		/// Set on press and cleared once movement passes the threshold or on release. While it is
		/// true and no drag has started, moves are tested against the threshold instead of updating
		/// the selection.
		/// </summary>
		private bool						isTracking =			false;
		private bool						isSelectDragging =		false;
		private bool						isMoveSelectionDragging;
		internal bool                       isTableDragging;
		private bool						isClickSelecting =		false;
        /// <summary>
        /// Set when a single press lands inside the current selection. Release then either places
        /// the caret at the press point, if no drag happened, or the move becomes a move-drag.
        /// </summary>
        private bool                        moveCaretOnMouseUp;

        /// <summary>
        /// View coordinates of the press, then of the latest move once dragging. They are converted
        /// to document coordinates through the presenter when one exists.
        /// </summary>
        private Point                       lastTrackingPosition;
		private DocumentPosition			dragStartPosition;
		private DocumentPosition			dropPosition;

		/// <summary>
		/// Shift state captured on the last single press. The move handler reads this field, not a
		/// fresh key state, when a drag starts.
		/// </summary>
		private bool						shiftPressed =			false;

		/// <summary>
		/// Movement in either axis needed before a press becomes a drag. For example, a move from
		/// (10,10) to (12,14) has a largest delta of 4 and starts a drag, while a move to (12,13)
		/// has 3 and does not.
		/// </summary>
		private static readonly int			MOUSE_MOVE_THRESHOLD =		3;
		internal static readonly double		CLICK_TIMESPAN =	400;
		private int							subsequentClicks =		0;	// 0 means a single click, 1 means a double click, 2 means a triple click
		/// <summary>
		/// MinValue means the next press can never count as a repeat; moves from the same source
		/// reset the field to it.
		/// </summary>
		private DateTime					lastRegisteredButtonDown = DateTime.MinValue;

		SourceType							lastRegisteredSource = SourceType.Mouse;

		private void DebugWrite(string msg)
		{
		}


		public bool IsDragging
		{
			get { return (this.isSelectDragging || this.isMoveSelectionDragging || this.isTableDragging);}
		}


		public bool IsMoveSelectionDragging
		{
			get { return this.isMoveSelectionDragging;}
		}

		public bool IsTracking
		{
			get { return this.isTracking;}
		}


		public bool IsClickSelecting
		{
			get { return this.isClickSelecting; }
		}

		public DocumentPosition DropPosition
		{
			get { return this.dropPosition; }
		}

        private bool IsReadOnly
        {
            // Without a presenter or owner the document is treated as read-only, which rules out
            // move-dragging.
            get { return this.presenter != null && this.presenter.Owner != null ? this.presenter.Owner.IsReadOnly : true; }
        }

		public MouseSelectionHandler(RadDocument document)
		{
			this.document = document;
			// A single drop position object is reused for the handler's whole life; drags move it
			// rather than replace it.
			this.dropPosition = new DocumentPosition(this.document.DocumentLayoutBox, false, this.document.EnsureValidPositionCallback);
		}

		public MouseSelectionHandler(RadDocument document, IDocumentEditorPresenter presenter)
			: this(document)
		{
			this.presenter = presenter;
		}


		public event EventHandler<SelectionDragEventArgs> SelectionDragged;
		protected virtual void OnSelectionDragged(SelectionDragEventArgs e)
		{
			if (SelectionDragged != null)
				SelectionDragged(this, e);
		}


		/// <summary>
		/// Records now as the latest press and compares it with the previous one. Within
		/// CLICK_TIMESPAN the repeat count rises and true is returned; otherwise the count resets
		/// to 0. For example, presses at 0, 250 and 500 ms give counts 0, 1 and 2, while a press
		/// 450 ms after the previous one gives 0.
		/// </summary>
		private bool CheckMultipleClick()
		{
			DateTime lastButtonDown = this.lastRegisteredButtonDown;
			this.lastRegisteredButtonDown = DateTime.Now;

			TimeSpan registerInterval = this.lastRegisteredButtonDown - lastButtonDown;

			if (registerInterval < TimeSpan.FromMilliseconds(CLICK_TIMESPAN))
			{
				++this.subsequentClicks;
				return true;
			}
			
			this.subsequentClicks = 0;
			return false;
		}

		public void RegisterDocumentMouseDown(bool ctrlPressed, bool shiftPressed, Point position, UIElement originalSource = null, SourceType source = SourceType.Mouse)
		{
			if (this.presenter != null && this.presenter.Owner != null && !this.presenter.Owner.IsSelectionEnabled)
            {
                return;
            }
            
            this.lastRegisteredSource = source;

		    if (this.presenter != null && this.presenter.Owner != null)
		    {
		        this.presenter.Owner.HideSelectionMarkers();
		    }

            // Capture is taken only when the presenter is a UIElement, and it is released on mouse
            // up.
            CaptureMouse();

			lastTrackingPosition = position;

			if (!CheckMultipleClick())
			{
				RegisterDocumentSingleMouseDown(ctrlPressed, shiftPressed, position, originalSource);
			}
			else
			{
				RegisterDocumentMultipleMouseDown(ctrlPressed, shiftPressed, position);
			}

            // The caret follows the press at once, except when the click selected something or the
            // caret move is deferred to release.
            if (!this.IsClickSelecting && !this.moveCaretOnMouseUp)
            {
                SetDocumentPosition(this.document.CaretPosition, position, false);
            }
		}

		private void RegisterDocumentSingleMouseDown(bool ctrlPressed, bool shiftPressed, Point position, UIElement originalSource)
		{
		    if (this.presenter != null && this.presenter.Owner != null && !this.presenter.Owner.IsSelectionEnabled)
		    {
		        return;
		    }

			DebugWrite("Registered single click");

			InlineLayoutBox inlineBox = null;

			// The layout box of the hit element is preferred; hit testing by point is the
			// fallback.
			if (originalSource != null)
			{
				inlineBox = originalSource.GetAssociatedLayoutBox() as InlineLayoutBox;
			}

			if (inlineBox == null)
			{
				inlineBox = GetLayoutBox(position) as InlineLayoutBox;
			}

			if (inlineBox != null && (inlineBox.AssociatedInline is ImageInline ||  inlineBox.AssociatedInline is FloatingImageBlock))
			{
				SelectImage(inlineBox);
				this.isClickSelecting = true;
				// Inline images keep tracking so that later moves are handled; floating images
				// release the mouse capture at once.
				if (inlineBox.AssociatedInline is ImageInline)
                {
                    this.isTracking = true;
                }
                else if (inlineBox.AssociatedInline is FloatingBlock)
                {
                    this.ReleaseMouseCapture();
                }
				return;
			}

			this.isClickSelecting = false;

			// A further press while still tracking changes nothing more.
			if (this.isTracking)
				return;

			// A press during a drag finishes that drag as if the button had been released.
			if (this.isSelectDragging || this.isMoveSelectionDragging)
			{
				RegisterDocumentMouseUp();
				return;			// ignoring subsequent mouseDown events	
			}

			this.isTracking = true;
			this.shiftPressed = shiftPressed;

			DocumentPosition clickingPosition = new DocumentPosition(this.document);
			SetDocumentPosition(clickingPosition, lastTrackingPosition, true);

			// Pressing inside the selection keeps it so that a drag can move it. A press elsewhere
			// without Ctrl or Shift drops the selection.
			if (document.Selection.ContainsPosition(clickingPosition))
			{
				DebugWrite("Clicked in selection - postpone caret moving for MouseUp");
                this.moveCaretOnMouseUp = true;
			}
			else
			{
				if (!ctrlPressed && !shiftPressed)
					document.Selection.Clear();
			}
		}

		private void RegisterDocumentMultipleMouseDown(bool ctrlPressed, bool shiftPressed, Point position)
		{
		    if (this.presenter != null && this.presenter.Owner != null && !this.presenter.Owner.IsSelectionEnabled)
		    {
		        return;
		    }
			DebugWrite("Registered multiple click. SubsequentClicks = " + this.subsequentClicks);

			if (!ctrlPressed)
				document.Selection.Clear();

			this.isClickSelecting = true;

			this.isTracking = true;
			this.isSelectDragging = false;
			this.isMoveSelectionDragging = false;

			// Ctrl shifts the parity by one; odd counts select a word and even counts a paragraph.
			// A double click (1) selects a word, a triple click (2) a paragraph and a fourth quick
			// press (3) a word again. With Ctrl a double click gives 1+1=2 and selects the
			// paragraph.
			int clicks = ctrlPressed ? this.subsequentClicks + 1 : this.subsequentClicks;

			bool selectWord = clicks % 2 == 1;

			if (selectWord)
				SelectWord(position);
			else
				SelectParagraph(position);
		}


        public void RegisterDocumentMouseMove(Point position, SourceType source = SourceType.Mouse)
		{
            if (this.presenter != null && this.presenter.Owner != null && !this.presenter.Owner.IsSelectionEnabled)
            {
                return;
            }

		    // Returning here also skips the click-timer reset below, so a press with no real
		    // movement can still count toward a repeat click.
		    if (this.lastTrackingPosition == position)
			{
				DebugWrite("Discarding MouseMove because position was not changed.");
				return;
			}

            // Any real move from the same input source cancels repeat-click detection, so the next
            // press starts over as a single click.
            if (source == this.lastRegisteredSource)
            {
                this.lastRegisteredButtonDown = DateTime.MinValue;
            }

			this.subsequentClicks = 0;
			this.isClickSelecting = false;

			if (this.isTracking && !this.isSelectDragging && !this.isMoveSelectionDragging)
			{
				double deltaX = Math.Abs(lastTrackingPosition.X - position.X);
				double deltaY = Math.Abs(lastTrackingPosition.Y - position.Y);
				double maxDelta = Math.Max(deltaX, deltaY);

				if (maxDelta > MOUSE_MOVE_THRESHOLD)
				{
					this.isTracking = false;
					this.moveCaretOnMouseUp = false;

					this.dragStartPosition = new DocumentPosition(this.document.DocumentLayoutBox);
					SetDocumentPosition(this.dragStartPosition, this.lastTrackingPosition, true);

					// A drag that starts inside the only selection range of an editable document
					// moves that selection; every other drag selects text from the press point.
					if (this.document.Selection.Ranges.Count == 1 && this.document.Selection.ContainsPosition(this.dragStartPosition) && !this.IsReadOnly)
					{
						DebugWrite("Started MoveSelectionDragging");
						this.isMoveSelectionDragging = true;

						this.lastTrackingPosition = position;

                        if (this.presenter != null)
						{
							presenter.ShowDropMarker(this.dragStartPosition);
						}

						UpdateSelectionAndCaretPosition();
					}
					else
					{
						DebugWrite("Started selecting");

						this.isSelectDragging = true;

						if (!shiftPressed)
						{
                            if (!this.isClickSelecting)
                            {
                                // A copy is adjusted and used as the selection anchor, which
                                // leaves dragStartPosition untouched.
                                DocumentPosition startPosition = new DocumentPosition(this.dragStartPosition);
                                this.document.EnsureValidPositionCallback(startPosition,() => false);

                                
                                this.document.Selection.AddSelectionStart(startPosition);
                            }

							this.lastTrackingPosition = position;
						}
						else
						{
							// With Shift the existing selection is extended to the pointer at once
							// instead of being anchored again.
							this.lastTrackingPosition = position;
							UpdateSelectionAndCaretPosition();
						}
					}
				}
			}
			else
			{
				// When already dragging, each move updates the selection end or the drop marker;
				// when not tracking, the update does nothing.
				this.lastTrackingPosition = position;
				UpdateSelectionAndCaretPosition();
			}
		}

		public void RegisterDocumentMouseRightButtonDown(Telerik.WinControls.RichTextEditor.UI.UIElement originalSource, SourceType source = SourceType.Mouse)
        {
            if (this.presenter != null && this.presenter.Owner != null && !this.presenter.Owner.IsSelectionEnabled)
            {
                return;
            }

			InlineLayoutBox inlineBox = null;

			if (originalSource != null)
			{
				inlineBox = originalSource.GetAssociatedLayoutBox() as InlineLayoutBox;
			}

			// Right-clicking an image selects it; any other target leaves the selection and caret
			// unchanged.
			if (inlineBox != null && (inlineBox.AssociatedInline is ImageInline || inlineBox.AssociatedInline is FloatingImageBlock))
			{
				this.isClickSelecting = true;
				SelectImage(inlineBox);
				this.isClickSelecting = true;
			}
		}

        public void RegisterDocumentMouseUp(SourceType source = SourceType.Mouse)
        {
            if (this.presenter != null && this.presenter.Owner != null && !this.presenter.Owner.IsSelectionEnabled)
            {
                return;
            }

            ReleaseMouseCapture();

            // Selection markers, hidden on press, are shown again only after a touch release.
            if (this.presenter != null && source == SourceType.Touch)
            {
                this.presenter.Owner.ShowSelectionMarkers();
			}

            // A press inside the selection that never became a drag only places the caret at the
            // press point.
            if (moveCaretOnMouseUp)
            {
                DebugWrite("Moving caret on MouseUp");
                ClearStateFlags();
				SetDocumentPosition(this.document.CaretPosition, lastTrackingPosition, true);
                return;
            }

            // The drop is resolved first; the final update still runs with the drag flags set, and
            // only then are they cleared.
            if (isMoveSelectionDragging)
            {
                MoveSelectedDocument();
            }

            UpdateSelectionAndCaretPosition();
            ClearStateFlags();
        }

        private void CaptureMouse()
        {
            var elem = this.presenter as UIElement;

            if (elem != null)
            {
                elem.CaptureMouse();
            }
        }

        private void ReleaseMouseCapture()
        {
            var elem = this.presenter as UIElement;

            if (elem != null)
            {
                elem.ReleaseMouseCapture();
            }
        }

        private void MoveSelectedDocument()
        {
        	if (this.presenter != null)
        	{
        		presenter.HideDropMarker();
        	}

            // A drop is ignored unless the drop position lies in an inline box and outside the
            // selection being dragged.
            if (!(this.dropPosition.CurrentPositionHandler is InlineBoxPositionHandler))
            {
                return;
            }

           if (document.Selection.ContainsPosition(this.dropPosition))
           {
               return;
           }

			// notify external components that drag is finished and request an update of the new drop position.
			// do not change the document structure here.
           SelectionDragEventArgs args = new SelectionDragEventArgs(this.dropPosition);
           OnSelectionDragged(args);
        }


		public void HandleDocumentCaretPositionChanged(bool ctrlPressed, bool shiftPressed)
		{
			// Caret moves during document edits, during mouse gestures or with Shift keep the
			// selection; any other caret move cancels it.
			if (document.IsModifyingDocument || this.isTracking || isSelectDragging || isMoveSelectionDragging || shiftPressed)
				return;
			// caret has moved by key, selection should be cleared
			CancelSelection();
		}

		private void UpdateSelectionAndCaretPosition()
		{
            // Does nothing unless a drag is active.
            if (this.isSelectDragging || this.isMoveSelectionDragging)
			{
				DocumentPosition position = new DocumentPosition(document);
				SetDocumentPosition(position, lastTrackingPosition, true);
                
				if (isSelectDragging && position != document.CaretPosition)
				{
					// During a select-drag the end of the last range follows the pointer. The
					// anchor is that range's start, or its end when reversed, or the pointer
					// position itself when there is no range. AddSelectionEndInternal may return
					// an adjusted position, and the caret takes that result.
					SelectionRange lastRange = this.document.Selection.Ranges.InternalLast;
					DocumentPosition lastStartPosition;
					if (lastRange != null)
					{
						lastStartPosition = lastRange.IsReversed ? lastRange.EndPosition : lastRange.StartPosition;
					}
					else
					{
						lastStartPosition = position;
					}

                    //NOTE: do not allow setting the caret inside an empty layout box because layout box is created even if there is no content. this will result in moving the caret to the end of the line
                    this.document.EnsureValidPositionCallback(position, () => position >= lastStartPosition);
                    
					document.CaretPosition.MoveToPosition(position);

					position = this.document.Selection.AddSelectionEndInternal(position, true);

					document.CaretPosition.MoveToPosition(position);
				}

                // During a move-drag only the drop position and its marker follow the pointer; the
                // selection stays as it was.
                if (isMoveSelectionDragging && position != this.dropPosition)
                {
                    this.dropPosition.MoveToPosition(position);

                    if (this.presenter != null)
                    {
                        this.presenter.MoveDropMarker(position);
                    }
                }
			}
		}


		/// <summary>
		/// Returns true only when a non-empty selection was cleared; the state flags are reset
		/// either way.
		/// </summary>
		public bool CancelSelection()
		{
			ClearStateFlags();

			if (document.Selection.IsEmpty)
				return false;

			document.Selection.Clear();
			return true;
		}

		private void ClearStateFlags()
		{
			this.isTracking = false;
			this.isSelectDragging = false;
			this.isMoveSelectionDragging = false;
			this.isClickSelecting = false;
		    this.moveCaretOnMouseUp = false;
		}

		private LayoutBox GetLayoutBox(Point position)
		{
			LayoutBox result;
			if (presenter == null)
				result = document.GetLayoutBoxByPosition(position.ToPointF());
			else
				result = document.GetLayoutBoxByPosition(presenter.GetDocumentPointFromViewPoint(position).ToPointF());
			return result;
		}

		/// <summary>
		/// With a presenter, view points are first converted to document coordinates; without one
		/// the point is used as is.
		/// </summary>
		private void SetDocumentPosition(DocumentPosition documentPosition, Point position, bool moveToNextIfOutOfBox)
		{
			if (presenter == null)
				documentPosition.SetPosition(position.ToPointF(), moveToNextIfOutOfBox);
			else
				documentPosition.SetPosition(presenter.GetDocumentPointFromViewPoint(position).ToPointF(), moveToNextIfOutOfBox);
		}



		/// <summary>
		/// Selects exactly the image inline, from its start to the next inline, and places the
		/// caret after it.
		/// </summary>
		private void SelectImage(InlineLayoutBox inlineBox)
		{
			document.Selection.Clear();

			DocumentPosition startPosition = new DocumentPosition(document);
			startPosition.MoveToInline(inlineBox, 0);
			
			DocumentPosition endPosition = new DocumentPosition(startPosition);
			endPosition.MoveToNextInline();
			
			document.CaretPosition.MoveToPosition(endPosition);

			document.Selection.AddSelectionStart(startPosition);
			document.Selection.AddSelectionEndInternal(endPosition, true);
		}


		/// <summary>
		/// The span runs from the start of the word under the point to the start of the next word.
		/// </summary>
		private void SelectWord(Point position)
		{
			DocumentPosition p = new DocumentPosition(document.DocumentLayoutBox, false);
			SetDocumentPosition(p, position, false);

			DocumentPosition wordStart = new DocumentPosition(p);
			wordStart.MoveToCurrentWordStart();
            this.document.EnsureValidPositionCallback(wordStart,() => true);

			DocumentPosition wordEnd = new DocumentPosition(p);
			wordEnd.MoveToNextWordStart();
            this.document.EnsureValidPositionCallback(wordEnd, () => false);
            AddToSelectionRespectingSkipPositionRanges(wordStart, wordEnd);
        }

		/// <summary>
		/// The span runs from the paragraph's first position to the first position of the next
		/// paragraph.
		/// </summary>
		private void SelectParagraph(Point position)
		{
			DocumentPosition p = new DocumentPosition(document.DocumentLayoutBox, false);
			SetDocumentPosition(p, position, false);

			DocumentPosition paragraphStart = new DocumentPosition(p, false);
			paragraphStart.MoveToFirstPositionInParagraph();

			DocumentPosition paragraphEnd = new DocumentPosition(p, false);
			paragraphEnd.MoveToFirstPositionInNextParagraph();

            AddToSelectionRespectingSkipPositionRanges(paragraphStart, paragraphEnd);
        }

        /// <summary>
        /// When the span starts in a table cell and ends outside that cell, the whole cell is
        /// selected instead. Otherwise both ends are widened over skip-position ranges, and the
        /// caret goes to the end.
        /// </summary>
        private void AddToSelectionRespectingSkipPositionRanges(DocumentPosition start, DocumentPosition end)
        {
            if (start.IsPositionInsideTable && !this.PositionsAreInSameCell(start, end))
            {
                this.document.Selection.AddTableCellToSelection(start.GetCurrentTableCellBox().AssociatedTableCell);
                return;
            }

            start.MoveToSkipPositionsRangeStart();
            end.MoveToSkipPositionsRangeEnd();

			document.CaretPosition.MoveToPosition(end);

			document.Selection.AddSelectionStart(start);

			document.Selection.AddSelectionEndInternal(end, true);
        }

        /// <summary>
        /// Returns false when either position is outside a table.
        /// </summary>
        private bool PositionsAreInSameCell(DocumentPosition start, DocumentPosition end)
        {
            TableCellLayoutBox startCellBox = start.GetCurrentTableCellBox();
            TableCellLayoutBox endCellBox = end.GetCurrentTableCellBox();

            if (startCellBox == null || endCellBox == null)
            {
                return false;
            }

            return startCellBox.AssociatedTableCell == endCellBox.AssociatedTableCell;
        }
	}
}
