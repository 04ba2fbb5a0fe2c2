/*
 * Draws red wavy underlines under misspelled words in the visible part of a document. Each
 * viewport update is debounced by 50 ms. The update then clears the layer and resets cached
 * results for every box of a word that holds an unchecked box. It draws underlines at once from
 * boxes already marked wrong, then schedules a proofing pass over the visible range through
 * DocumentProofingManager. That pass builds underline elements into finalUIElements, and a chained
 * step copies them into the layer and invalidates the control. Passes share curretlyExecuting, the
 * last viewport and offset, and the documentChanged flag, which is set by the PresentationChanged
 * subscription.
 */
namespace Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers
{
    using System;
    using System.Collections.Generic;
    using Telerik.WinControls;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Proofing;
    using Telerik.WinForms.Documents.TextSearch;
    using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
    using Telerik.WinForms.Documents.UI.Layers;
    using Telerik.WinForms.Documents.Utils;

    public class ProofingErrorsDecorationUILayer : DecorationUILayerBase
    {
        #region Fields

        /// <summary>
        /// Default cap handed to the proofing manager as MaximumIncorrectWordsNumber; subclasses
        /// can override the property to change it.
        /// </summary>
        private const int DefaultMaximumIncorrectWordsNumber = 256;

        /// <summary>
        /// Pending boxes of the current underline run: AddNextBlock appends to it, and
        /// FlushRectangles turns it into elements and empties it.
        /// </summary>
        private readonly List<SpanLayoutBox> underlineRectangles;
        /// <summary>
        /// Together with lastViewPort, the view when the running job started; a new request with a
        /// different view halts that job instead of letting it continue.
        /// </summary>
        private PointF lastViewOffset;
        private RectangleF lastViewPort;
        /// <summary>
        /// The proofing job in flight, or null when none; the last chained step of a job sets it
        /// back to null.
        /// </summary>
        private DelayedExecution curretlyExecuting;
        /// <summary>
        /// Set by PresentationChanged or ForceUpdateUIViewPort; it forces a running job to be
        /// halted and restarted, and is reset when a new job starts.
        /// </summary>
        private bool documentChanged;
        private IDocumentEditorPresenterContainer editor;
        private UILayerUpdateContext currentUpdateContext;
        /// <summary>
        /// Underlines built by the proofing pass, kept here until the final chained step adds them
        /// to the layer; cleared at the start of each pass.
        /// </summary>
        private readonly List<UIElement> finalUIElements = new List<UIElement>();

        private RadDocument currentDocument;

        /// <summary>
        /// Time of the first request that arrived while a job was still running; once more than
        /// 1000 ms pass, the next job runs with executeAsynch false. The pass clears it when it
        /// starts.
        /// </summary>
        private DateTime? firstRefreshRequest;

        /// <summary>
        /// Created once on first update; its delegate reads cachedContext when it fires, so it uses
        /// the context from the latest call.
        /// </summary>
        private DelayedExecution updateDelayedAction;
        private UILayerUpdateContext cachedContext;
        #endregion

        #region Ctor

        public ProofingErrorsDecorationUILayer()
        {
            this.underlineRectangles = new List<SpanLayoutBox>();
        }

        #endregion

        #region Properties

        public override string Name
        {
            get
            {
                return DefaultUILayers.ProofingErrorsDecoration;
            }
        }
        #region Properties

        /// <summary>
        /// Limit on incorrect words collected per pass, applied to each DocumentProofingManager
        /// this layer creates.
        /// </summary>
        protected virtual int MaximumIncorrectWordsNumber
        {
            get { return DefaultMaximumIncorrectWordsNumber; }
        }
        #endregion


        #endregion

        #region Methods

        /// <summary>
        /// Also detaches the PresentationChanged handler that MarkBoxesWithSpellingErrorsAsynch
        /// attaches.
        /// </summary>
        public override void ClearChildren()
        {
            base.ClearChildren();

            if (this.currentDocument != null)
            {
                this.currentDocument.PresentationChanged -= this.currentDocument_PresentationChanged;
            }
        }

        /// <summary>
        /// Marking the document changed makes the next pass halt any running job rather than keep
        /// it; nothing is redrawn if no update context has been received yet.
        /// </summary>
        internal void ForceUpdateUIViewPort()
        {
            this.documentChanged = true;
            if (this.currentUpdateContext != null)
            {
                this.UpdateViewPort(this.currentUpdateContext);
            }
        }
        /// <summary>
        /// Underline thickness scales with font size, e.g. 16 gives 1 and 12 gives 0.75.
        /// </summary>
        private static double GetUnderlineHeightByFontSize(double fontSize)
        {
            return fontSize / 16;
        }

        /// <summary>
        /// Left empty; the layer's decorations are cleared only by the explicit base.Clear() calls
        /// inside the debounced update action.
        /// </summary>
        protected override void Clear()
        {
        }

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            Action action = delegate
			{
				// The update has no editor to query without a presenter owner, so nothing is done.
				if (this.cachedContext == null || this.cachedContext.Presenter == null || this.cachedContext.Presenter.Owner == null)
				{
					return;
				}

				this.currentUpdateContext = this.cachedContext;
				this.currentDocument = this.Document;
				this.editor = this.cachedContext.Presenter.Owner;

				// With spell checking off or no document, the layer is just emptied, so no
				// underlines remain.
				if (!this.editor.IsSpellCheckingEnabled || (this.currentDocument == null))
				{
					base.Clear();
				}
				else
				{
					base.Clear();
					var visibleBoxes = new List<SpanLayoutBox>(this.cachedContext.GetVisibleTextLayoutBoxes());

					if (visibleBoxes.Count == 0)
					{
						return;
					}

					// Runs before drawing so boxes of a word being edited lose stale results and
					// are not underlined from an outdated check.
					this.InvalidateAllBoxesOfPartiallyChangedWords(visibleBoxes);
					this.UpdateUiWithMarkedSpellingErrors(visibleBoxes);

					// Cached results were drawn above; this re-proofs the visible range so new or
					// reset boxes are checked.
					this.MarkBoxesWithSpellingErrorsAsynch(this.currentUpdateContext.ViewOffset,
											this.currentUpdateContext.ViewPort,
											visibleBoxes);
					if (this.GetLayerUIElement().ElementState == ElementState.Loaded)
						this.GetLayerUIElement().ElementTree.Control.Invalidate();
				}
			};
            if (this.updateDelayedAction == null)
            {
                this.updateDelayedAction = new DelayedExecution(action, 50);
            }
            this.cachedContext = context;
            this.updateDelayedAction.Execute();
        }

		/// <summary> 
		/// Finds the boxes that have no spell check result and clears the spell check for each box of their words.
		/// </summary>
		/// <param name="visibleBoxes"> The boxes of the visible text.</param>
		private void InvalidateAllBoxesOfPartiallyChangedWords(IList<SpanLayoutBox> visibleBoxes)
		{
			// Boxes are collected before any reset so that only boxes unchecked on entry start a
			// word walk, not ones nulled by an earlier walk.
			var partiallyChangedBoxes = new List<SpanLayoutBox>();
			for (var i = 0; i < visibleBoxes.Count; i++)
			{
				var checkResult = visibleBoxes[i].SpellCheckResult;
				if (checkResult == null)
				{
					partiallyChangedBoxes.Add(visibleBoxes[i]);
				}			
			}

			foreach (var spanLayoutBox in partiallyChangedBoxes)
			{
				if (!spanLayoutBox.IsRemoved)
				{
					// Both positions start at offset 0 of the same box and are then widened to the
					// first and last box of the word around it.
					var startPosBox = new DocumentPosition(this.currentDocument);
					startPosBox.MoveToInline(spanLayoutBox, 0);
					var endPosBox = new DocumentPosition(this.currentDocument);
					endPosBox.MoveToInline(spanLayoutBox, 0);

					DocumentTextMap.MoveToFirstBoxInWord(startPosBox);
					DocumentTextMap.MoveToLastBoxInWord(endPosBox);

					Action<DocumentPosition> markAction = delegate(DocumentPosition inlineBoxPosition)
					{
						var box = inlineBoxPosition.GetCurrentInlineBox() as SpanLayoutBox;
						if (box != null)
						{
							box.SpellCheckResult = null;
						}
					};

					// The loop stops on the last box without visiting it, so the call after the
					// loop resets that box too.
					while (startPosBox.GetCurrentInlineBox() != endPosBox.GetCurrentInlineBox())
					{
					
						markAction(startPosBox);
						startPosBox.MoveToNextInline();
					}
				
					markAction(startPosBox);
				}
			}
		}

		/// <summary>
		/// Draws underlines straight into the layer for boxes whose SpellCheckResult is false; null
		/// and true results are not drawn. Adjacent wrong boxes merge into one underline until the
		/// line, the subscript state or a formatting symbol breaks the run.
		/// </summary>
		private void UpdateUiWithMarkedSpellingErrors(IList<SpanLayoutBox> visibleBoxes)
		{
			ParagraphLineInfo lineInfo = null;

			bool? lastIsSubscript = null;

			foreach (var spanBox in visibleBoxes)
			{
				RectangleF spanRectangle = spanBox.ControlBoundingRectangle;

                if (spanRectangle.IntersectsWith(this.currentUpdateContext.ViewPort))
                {
                    bool isSubscript = (spanBox.AssociatedSpan.BaselineAlignment == BaselineAlignment.Subscript);
                    // Seeding from the first visible box keeps its subscript state from forcing a
                    // flush by itself.
                    if (lastIsSubscript == null)
                    {
                        lastIsSubscript = isSubscript;
                    }

                    // Flushing here ends the current run, so one underline never spans two lines,
                    // mixed subscript and normal text, or a formatting symbol.
                    if (lineInfo != spanBox.LineInfo || lastIsSubscript.Value != isSubscript || spanBox.IsFormattingSymbol)
                    {
                        this.FlushRectangles();
                        lineInfo = spanBox.LineInfo;
                        lastIsSubscript = isSubscript;
                    }

                    if (!spanBox.IsFormattingSymbol)
                    {
                        if (spanBox.SpellCheckResult == false)
                        {
                            this.AddNextBlock(spanBox);
                        }
                    }
                }
			}

			this.FlushRectangles();
		}

		/// <summary>
		/// Starts a delayed proofing job over the range from the first to the last visible box,
		/// unless a job for the same view is already running. The job is chained in three steps:
		/// gather incorrect words, build underline elements, then publish them and reset the job
		/// state.
		/// </summary>
		private void MarkBoxesWithSpellingErrorsAsynch(PointF viewOffset, RectangleF viewPort, IList<SpanLayoutBox> visibleLayoutBoxes)
		{
            if (this.currentDocument == null)
            {
                return;
            }

            ParagraphLineInfo lineInfo = null;
            bool? lastIsSubscript = null;

			var proofingManager = new DocumentProofingManager(this.currentDocument, this.editor.SpellChecker, this.editor.IgnoredWords)
			                      {
									  MaximumIncorrectWordsNumber = this.MaximumIncorrectWordsNumber
			                      };

			// Get the first inline box in the visible text
			var firstVisibleInlineBox = FindFirstVisibleInlineBox(visibleLayoutBoxes);
			// FindFirstVisibleInlineBox gives null only when the list holds no non-null box; in
			// that case there is nothing to proof.
			if (firstVisibleInlineBox == null)
			{
				return;
			}

			// Pos1 is at the beggining of the first inline box in the visible text.
			var startPosition = new DocumentPosition(this.currentDocument);
			startPosition.MoveToInline(firstVisibleInlineBox, 0);

			// Get the last inline box in the visible text
			var lastVisibleInlineBox = FindLastVisibleInlineBox(visibleLayoutBoxes);

			// Pos2 is at the end of the last inline box in the visible text.
			var endPosition = new DocumentPosition(this.currentDocument);
			endPosition.MoveToInline(lastVisibleInlineBox, 0);

			bool executeAsynch = true;
			this.DebugWriteLine("Proofing: MarkBoxesWithSpellingErrorsAsynch");

			// An unchanged view with no document change keeps the running job and returns.
			// Otherwise the old job is halted and a new one replaces it.
			if (this.curretlyExecuting != null)
			{
				if (this.firstRefreshRequest == null)
				{
					this.firstRefreshRequest = DateTime.Now;
					this.DebugWriteLine("Proofing: Update - First Refresh Request.");
				}
				else if (DateTime.Now - this.firstRefreshRequest > new TimeSpan(0, 0, 0, 0, 1000))
				{
					{
						executeAsynch = false;
						this.DebugWriteLine("Proofing: executeAsynch = false");
					}
				}

				if (this.documentChanged || this.lastViewPort != viewPort || this.lastViewOffset != viewOffset) //viewPort has changed - abort the background job
				{
					this.DebugWriteLine("Proofing: Update - execution halted.");
					this.curretlyExecuting.Halt();
				}
				else
				{
					this.DebugWriteLine("Proofing: Update - execution continued.");
					return;
				}
			}

			this.lastViewOffset = viewOffset;
			this.lastViewPort = viewPort;
			this.documentChanged = false;
			// Removing before adding keeps the handler attached once, however many times a job
			// starts.
			this.currentDocument.PresentationChanged -= this.currentDocument_PresentationChanged;
			this.currentDocument.PresentationChanged += this.currentDocument_PresentationChanged;

			// When the delegate runs off the presenter's dispatcher thread, it applies the
			// caller's culture so words are checked under the same culture.
			var currentCulture = System.Threading.Thread.CurrentThread.CurrentCulture;
			Action getIncorrectWordsAction = delegate()
			{
				if (DispatcherExtensions.CheckAccess((RadObject)this.currentUpdateContext.Presenter) == false)
				{
					System.Threading.Thread.CurrentThread.CurrentCulture = currentCulture;
				}
				// Layout may have changed during the 300 ms delay; if an end box was removed, its
				// position is stale and the check is skipped.
				if (startPosition.CurrentPositionHandler.Box.IsRemoved || endPosition.CurrentPositionHandler.Box.IsRemoved)
				{
					return;
				}
				proofingManager.UpdateIncorrectWordsList(startPosition, endPosition);
			};

			var documentSpellChecker = this.editor.SpellChecker as DocumentSpellChecker;
			if (documentSpellChecker != null)
			{
				// Dictionaries are loaded here, before the delayed word check runs.
				documentSpellChecker.EnsureDictionariesAreLoaded();
			}

			// The word check runs 300 ms later on the editor's dispatcher, and runs synchronously
			// when the one-second limit has been passed.
			this.curretlyExecuting = new DelayedExecution(getIncorrectWordsAction, 300, executeAsynch, ((UIElement)this.editor).Dispatcher);

			this.DebugWriteLine("Proofing: BEGIN Update");
			// The second step reads the words found by the check, builds underlines into
			// finalUIElements with FlushRectangles(false), and chains the publishing step.
			Action firstAcion = delegate()
			{
				this.firstRefreshRequest = null;
				this.finalUIElements.Clear();

				// A null job means none is current any more, so its results are not drawn.
				if (this.curretlyExecuting == null)
				{
					return;
				}

				this.DebugWriteLine("Proofing: Get Incorrect Words List");
				var incorrectWords = proofingManager.GetIncorrectWordList();

				DelayedExecution nextDelayedAction = this.curretlyExecuting.NextAction;
				if (incorrectWords.Count == 0)
				{
					return;
				}

				Action mark = null;
				for (int i = 0; i < incorrectWords.Count; i++)
				{
					if (incorrectWords[i].WordPosition == null)
					{
						continue;
					}

					// The delegate is built once but reads the shared loop variable i when called,
					// so each call handles the current word.
					if (mark == null)
					{
						mark = delegate()
						{
							var errorWord = incorrectWords[i];
							foreach (SpanLayoutBox box in GetSpanBoxesBetween(errorWord.WordPosition.StartPosition,
							                               errorWord.WordPosition.EndPosition))
							{
								//Ignore boxes outside the viewport and formatting symbols.
								RectangleF boxbBounds = box.ControlBoundingRectangle;
								if (boxbBounds.IntersectsWith(this.currentUpdateContext.ViewPort) && !box.IsFormattingSymbol)
								{
									this.DebugWriteLine("Marking SpanBox: '" + box.Text + "'");
                                    bool isSubscript = (box.AssociatedSpan.BaselineAlignment == BaselineAlignment.Subscript);
                                    if (lastIsSubscript == null)
                                    {
                                        lastIsSubscript = isSubscript;
                                    }

									// A new line or subscript change closes the current run into
									// finalUIElements instead of the layer.
									if (lineInfo != box.LineInfo || lastIsSubscript.Value != isSubscript)
									{
										this.FlushRectangles(false);
										lineInfo = box.LineInfo;
                                        lastIsSubscript = isSubscript;
									}

									this.AddNextBlock(box);
								}
							}

							// Flushing after every word gives each word its own underline, even
							// when two wrong words sit side by side.
							FlushRectangles(false);
							this.DebugWriteLine("Proofing: Highlighted next error - " +
							              errorWord.WordPosition.StartPosition.GetCurrentSpanBox().Text);
						};
					}

					Action markAction = mark;
					markAction();
				}
				// Chained behind the step that follows this one, it adds the built underlines,
				// redraws if loaded, and marks the job finished by clearing curretlyExecuting and
				// detaching the handler.
				nextDelayedAction.NextAction = new DelayedExecution(
					() =>
						{
							this.CopyFinalElementsToDecoration();
							if (this.GetLayerUIElement().ElementState == ElementState.Loaded)
								this.GetLayerUIElement().ElementTree.Control.Invalidate();
							this.DebugWriteLine("END Update");
							this.curretlyExecuting = null;
							this.currentDocument.PresentationChanged -=
								this.currentDocument_PresentationChanged;
						}, 
					0);
			};

			this.curretlyExecuting.NextAction = new DelayedExecution(firstAcion, 10);
			this.curretlyExecuting.Execute(executeAsynch);

			executeAsynch = true; //reset the flag
		}

		private void currentDocument_PresentationChanged(object sender, EventArgs e)
		{
			this.DebugWriteLine("Proofing: Document changed during update.");
			this.documentChanged = true;
		}

		/// <summary>
		/// Yields the span boxes from pos1 to pos2 inclusive. Non-span inlines give null and are
		/// skipped, and the walk stops early at the document end. The same box at both ends is
		/// yielded once; if both ends give null, nothing is yielded.
		/// </summary>
		private static IEnumerable<SpanLayoutBox> GetSpanBoxesBetween(DocumentPosition pos1, DocumentPosition pos2)
		{
			SpanLayoutBox box1 = pos1.GetCurrentSpanBox();
			SpanLayoutBox box2 = pos2.GetCurrentSpanBox();

			if (box1 == box2 && box1 != null)
			{
				yield return box1;
				yield break;
			}

			var iterator = new DocumentPosition(pos1);
			while (box1 != box2)
			{
				if (box1 != null)
				{
					yield return box1;
				}
				if (!iterator.MoveToNextInline())
				{
					break;
				}
				box1 = iterator.GetCurrentSpanBox();
			}

			if (box2 != null)
			{
				yield return box2;
			}
		}

		/// <summary>
		/// The empty-bodied loop scans from the end and returns the last non-null box, or null if
		/// every entry is null or the list is empty.
		/// </summary>
		private static InlineLayoutBox FindLastVisibleInlineBox(IList<SpanLayoutBox> layoutBoxes)
		{
			int i = layoutBoxes.Count - 1;
			InlineLayoutBox inlineBox = null;
			for (; inlineBox == null && i >= 0; inlineBox = layoutBoxes[i], --i)
			{
			}
			return inlineBox;
		}

		/// <summary>
		/// Same scan from the front: returns the first non-null box, or null.
		/// </summary>
		private static InlineLayoutBox FindFirstVisibleInlineBox(IList<SpanLayoutBox> layoutBoxes)
		{
			int i = 0;
			InlineLayoutBox inlineBox = null;
			for (; inlineBox == null && i < layoutBoxes.Count; inlineBox = layoutBoxes[i], ++i)
			{
			}
			return inlineBox;
		}

		private void AddNextBlock(SpanLayoutBox spanBox)
		{
			this.underlineRectangles.Add(spanBox);
		}

		private void FlushRectangles()
		{
			this.FlushRectangles(true);
		}

		/// <summary>
		/// Turns the pending boxes into wave underlines, one per run of boxes with the same
		/// direction. Height is the largest fontSize/16 among them, so 12 and 24 give 1.5. With
		/// addToChildren true, elements go straight into the layer; otherwise they wait in
		/// finalUIElements.
		/// </summary>
		private void FlushRectangles(bool addToChildren)
		{
			if (this.underlineRectangles.Count == 0)
			{
				return;
			}

			double fontSize = 0;
			foreach (SpanLayoutBox box in this.underlineRectangles)
			{
				Span spanBox = box.AssociatedSpan;
				fontSize = Math.Max(fontSize, GetUnderlineHeightByFontSize(spanBox.CalculateFinalFontSize()));
			}

			Color color = Telerik.WinControls.RichTextEditor.UI.Colors.Red;
			color.A = 200;
			IUnderlineUIDecorationProvider decorationProvider = new WaveDecoration();

			float height = (float)fontSize;
			RectangleF rect = RectangleF.Empty;

			float rtlRight = 0;
			bool? currentIsRtl = null;

			RectangleF rectBox;
			foreach (SpanLayoutBox box in this.underlineRectangles)
			{
				if (currentIsRtl == null)
				{
					currentIsRtl = box.IsRtl;
				}

				// Left-to-right runs grow rightward: boxes at X 10 width 20 and X 30 width 15 give
				// X 10 width 35. Right-to-left runs keep the first box's right edge: right 120,
				// then a box at X 80, gives X 80 width 40.
				if (box.IsRtl == currentIsRtl)
				{
					rectBox = box.ControlBoundingRectangle;

					//Add next rectangle to area covered by current UI element.
					if (rect == RectangleF.Empty)
					{
						if (box.IsRtl)
						{
							//Horizontal boundary for the current underline element.
							rtlRight = rectBox.Right;
						}

						rect = box.ControlBoundingRectangle;
						// The underline sits at the box top plus its baseline offset, not at the
						// box bottom.
						rect.Y = rectBox.Top + box.BaselineOffset;
						rect.Height = height;
					}
					else
					{
						if (!box.IsRtl)
						{
							rect.Width = rectBox.X + rectBox.Width - rect.X;
						}
						else
						{
							rect.X = rectBox.X;
							rect.Width = rtlRight - rectBox.X;
						}
					}
				}
				else
				{
					//Create underline element from all ProofErrorInlineBox elements.
					if (rect != RectangleF.Empty)
					{
						UIElement element = decorationProvider.CreateDecorationUI(rect, color);
						if (addToChildren)
						{
							this.AddDecorationElement(element);
						}
						else
						{
							this.finalUIElements.Add(element);
						}
					}

					//Start new UI element.
					rect = RectangleF.Empty;
					rectBox = box.ControlBoundingRectangle;

					if (box.IsRtl)
					{
						rtlRight = rectBox.Right;
					}

					rect = box.ControlBoundingRectangle;
					rect.Y = rectBox.Top + box.BaselineOffset;
					rect.Height = height;
				}


				currentIsRtl = box.IsRtl;
			}

			//Create the last underline UI element.
			if (rect != RectangleF.Empty)
			{		
				UIElement element = decorationProvider.CreateDecorationUI(rect, color);
				if (addToChildren)
				{
					this.AddDecorationElement(element);
				}
				else
				{
					this.finalUIElements.Add(element);
				}
			}

			// Emptying the list lets the next run start fresh; an empty list returns early above.
			this.underlineRectangles.Clear();
		}

		private void CopyFinalElementsToDecoration()
		{
			foreach (UIElement element in this.finalUIElements)
			{
				this.AddDecorationElement(element);
			}
		}

		/// <summary>
		/// Has no body, so every debug message is discarded.
		/// </summary>
		private void DebugWriteLine(string message)
		{
		}
        #endregion
    }
}
