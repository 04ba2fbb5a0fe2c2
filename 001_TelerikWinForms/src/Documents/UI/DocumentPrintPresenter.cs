/*
 * Presents a rich text document for printing, one section layout box at a time, and paints it into
 * a GDI drawing area. Setting Owner builds the UI layer stack from the owner's builder on the
 * first non-null owner, then clears the canvas and refills it with each layer's element. PrintPage
 * records the drawable area, snapshots every section's bounding rectangle, selects the requested
 * page and relayouts. That relayout makes MeasureOverride and ArrangeOverride feed the chosen
 * section to the header/footer container and the layers, then rotate and scale the canvas as
 * needed before painting. Editing features such as caret, hit testing and drop markers are empty
 * or throw NotSupportedException.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.UI.Layers;
using Telerik.WinForms.RichTextEditor;
using Document = Telerik.WinForms.Documents.Model.RadDocument;
using Telerik.WinControls.Paint;
using Size = System.Drawing.SizeF;
using SizeF = Telerik.WinForms.Documents.Model.SizeF;
using RectangleF = Telerik.WinForms.Documents.Model.RectangleF;
using PointF = Telerik.WinForms.Documents.Model.PointF;

namespace Telerik.WinForms.Documents.UI
{
	public class DocumentPrintPresenter : ContentControl, IDocumentEditorPresenter, IUILayerContainer
	{
		#region Static Members

		/// <summary>
		/// IsLayerSupported reports false for layers with these names, which keeps pages,
		/// selection, adorners, proofing marks, table movement and formatting symbols off the
		/// printed output.
		/// </summary>
		static readonly List<string> UnsupportedLayers = new List<string>(new string[]
		{
			DefaultUILayers.PagesLayer,
			DefaultUILayers.ForegroundLayer,
			DefaultUILayers.SelectionLayer,
			DefaultUILayers.AdornerLayer,
			DefaultUILayers.HeaderFooterOverlayLayer,
			DefaultUILayers.ProofingErrorsDecoration,
			DefaultUILayers.TableMovementLayer,
			DefaultUILayers.FormattingSymbolsLayer,
		});

		#endregion

		#region IDocumentEditorPresenter

		/// <summary>
		/// This presenter never scrolls, so offsets, scrollable extents and viewport sizes all
		/// report zero, and scroll requests throw.
		/// </summary>
		double IDocumentEditorPresenter.HorizontalOffset { get { return 0; } }
		double IDocumentEditorPresenter.VerticalOffset { get { return 0; } }
		double IDocumentEditorPresenter.ScrollableHeight { get { return 0; } }
		double IDocumentEditorPresenter.ScrollableWidth { get { return 0; } }
		double IDocumentEditorPresenter.ViewportHeight { get { return 0; } }
		double IDocumentEditorPresenter.ViewportWidth { get { return 0; } }
		void IDocumentEditorPresenter.ScrollToHorizontalOffset(double offset) { throw new NotSupportedException(); }
		void IDocumentEditorPresenter.ScrollToVerticalOffset(double offset) { throw new NotSupportedException(); }
		/// <summary>
		/// Invalidation is forwarded to this control, so the next layout pass re-runs
		/// MeasureOverride and ArrangeOverride.
		/// </summary>
		void IDocumentEditorPresenter.InvalidatePresenterMeasure() { this.InvalidateMeasure(); }
		void IDocumentEditorPresenter.InvalidatePresenterArrange() { this.InvalidateArrange(); }
		void IDocumentEditorPresenter.HandlePageUp() { }
		void IDocumentEditorPresenter.HandlePageDown() { }
		void IDocumentEditorPresenter.ScrollToNote(Note note) { }
		bool IDocumentEditorPresenter.IsFocused => false;


		void IDocumentEditorPresenter.UpdateScrollOffsetFromDocumentPosition(DocumentPosition position)
		{ }

		public void UpdateProofingTextDecoration()
		{
		}

		#endregion

		#region controls

		/// <summary>
		/// Created in the constructor, attached to the HeaderFooterLayer by SetupUILayers, and
		/// refreshed with the current section in MeasureOverride.
		/// </summary>
		private HeaderFooterContainer headerFooterContainer;

		private void InitializeHeaderFooterLayers()
		{
			this.headerFooterContainer = new HeaderFooterContainer(this);
			this.headerFooterContainer.HasFadeInReadOnlyMode = false;
		}

		#endregion

		#region Fields

		RichTextEditor.RadRichTextBox owner;
		/// <summary>
		/// Zero-based index shared by GetSectionLayoutBoxToDisplay (which section box) and
		/// GetVisibleDocumentRectangle (which entry of printPageSizes).
		/// </summary>
		private int currentPrintPage = 0;
		/// <summary>
		/// Filled by BeginPrint with one ControlBoundingRectangle per section, and read only while
		/// IsPrinting is true.
		/// </summary>
		RectangleF[] printPageSizes;
		Telerik.WinControls.RichTextEditor.UI.Canvas editorCanvas;
		/// <summary>
		/// Set by PrintPage from the draw area; SetEditorCanvasTransform compares orientation
		/// against it, and CalculateScaling fits the page into it.
		/// </summary>
		private SizeF printableArea;
		#endregion

		#region Properties

		public override bool IsFocusable { get { return true; } set { } }
		public RichTextEditor.RadRichTextBox Owner
		{
			get { return this.owner; }
			set
			{
				// Reassigning the same owner returns early, so layers are not cleared and set up
				// again for nothing.
				if (this.owner == value)
				{
					return;
				}
				// Layers are cleared while the old owner is still assigned, and set up again only
				// after the new one is stored.
				this.OnOwnerChanging();

				this.owner = value;
				this.OnOwnerChanged();
			}
		}

		IDocumentEditorPresenterContainer IUILayerContainer.Owner
		{
			get { return this.Owner; }
		}

		IDocumentEditorPresenterContainer IDocumentEditorPresenter.Owner
		{
			get { return this.Owner; }
			// The cast throws InvalidCastException for any container that is not a RadRichTextBox.
			set { this.Owner = (RichTextEditor.RadRichTextBox)value; }
		}

		public bool IsPrinting { get; set; }
		public PrintSettings Settings { get; set; }
		public UILayerStack UILayers { get; private set; }

		#endregion

		#region Constructors

		/// <summary>
		/// UILayers stays null until an owner is assigned, so layer methods such as SetupUILayers
		/// and ClearLayers need an owner first.
		/// </summary>
		public DocumentPrintPresenter(PrintSettings settings)
		{
			this.Settings = settings;

			this.editorCanvas = new Telerik.WinControls.RichTextEditor.UI.Canvas();
			this.Content = this.editorCanvas;

			this.InitializeHeaderFooterLayers();
		}

		#endregion

		#region IDocumentEditorPresenter

		void IDocumentEditorPresenter.UpdateLayout()
		{
			this.UpdateLayout();
		}

		#endregion

		private bool uiLayersInitialized = false;

		#region UI Layers

		/// <summary>
		/// Rebuilds the canvas from the current layer stack: it empties the layers and canvas, puts
		/// the header/footer container back into its layer if that layer exists, and adds each
		/// layer's element in stack order.
		/// </summary>
		void SetupUILayers()
		{
			this.ClearLayers();

			this.editorCanvas.Children.Clear();

			UIElementsLayer headerFooterLayer = this.UILayers.GetLayerByName(DefaultUILayers.HeaderFooterLayer) as UIElementsLayer;
			if (headerFooterLayer != null)
			{
				headerFooterLayer.AddChild(this.headerFooterContainer);
			}

			foreach (IUILayer layer in this.UILayers)
			{
				this.editorCanvas.Children.Add(layer.GetLayerUIElement());
			}
		}

		void ClearLayers()
		{
			foreach (IUILayer layer in this.UILayers)
			{
				layer.ClearChildren();
			}
			this.headerFooterContainer.CleanUp();
		}

		public bool IsLayerSupported(IUILayer layer)
		{
			return !UnsupportedLayers.Contains(layer.Name);
		}

		void UpdateUILayersViewPortSize(RectangleF viewPort)
		{
			Nullable<PointF> coordinatesOrigin = null;
			// The context carries no coordinate origin, the given viewport, and the section chosen
			// by currentPrintPage.
			UILayerUpdateContext context = new UILayerUpdateContext(coordinatesOrigin, viewPort, this, this.GetSectionLayoutBoxToDisplay());
			foreach (IUILayer layer in this.UILayers)
			{
				layer.UpdateViewPort(context);
			}
		}

		void ArrnageUILayers()
		{
			foreach (IUILayer layer in this.UILayers)
			{
				layer.ArrangeChildren();
			}
		}

		private void OnOwnerChanging()
		{
			if (this.owner == null)
				return;

			this.DoOnDocumentChanging();
		}

		void OnOwnerChanged()
		{
			if (this.owner == null)
				return;

			// The stack is built once; later owners reuse it and only go through clear and setup.
			if (!this.uiLayersInitialized)
			{
				this.InitializeUILayers(this.owner.UILayersBuilder);
				this.uiLayersInitialized = true;
			}

			this.DoOnDocumentChanged();
		}

		public void DoOnDocumentChanging()
		{
			this.ClearLayers();
		}

		public void DoOnDocumentChanged()
		{
			this.SetupUILayers();
		}

		private void UpdateEditorLayout()
		{
			InvalidateMeasure();
			InvalidateArrange();
			// UpdateLayout after both invalidations makes the measure and arrange passes run now
			// instead of later.
			UpdateLayout();
		}

		void InitializeUILayers(UILayersBuilder builder)
		{
			this.UILayers = new UILayerStack();
			// A new empty stack is created before the builder is handed this presenter as its
			// container.
			builder.BuildUILayers(this);
		}

		#endregion

		#region Miscellaneous


		public void FocusCaret() { }
		public void ShowCaret() { }
		public void HideCaret() { }
		public void UpdateCaretSize() { }

		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		Rect IDocumentEditorPresenter.GetCurrentSectionBoundsInView()
		{
			return Rect.Empty;
		}

		public DocumentPosition GetDocumentPositionFromViewPoint(Point viewPoint)
		{
			throw new NotSupportedException();
		}

		public Point GetDocumentPointFromViewPoint(Point viewPoint)
		{
			throw new NotSupportedException();
		}

		public Point GetViewPointFromDocumentPosition(DocumentPosition position)
		{
			return new Point();
		}

		public void RecreateUI()
		{
			this.SetupUILayers();
		}

		/// <summary>
		/// Walks the document's child layout boxes and returns the one at currentPrintPage, or null
		/// if the index is past the end; with three sections and currentPrintPage 1 it returns the
		/// second.
		/// </summary>
		SectionLayoutBox GetSectionLayoutBoxToDisplay()
		{
			SectionLayoutBox result = null;
			int counter = 0;
			foreach (LayoutBox sectionLayoutBox in this.Owner.Document.DocumentLayoutBox.ChildLayoutBoxes)
			{
				if (counter == this.currentPrintPage)
				{
					result = (SectionLayoutBox)sectionLayoutBox;
					break;
				}
				counter++;
			}

			return result;
		}

		#endregion
		#region Layout

		protected override System.Drawing.SizeF MeasureOverride(System.Drawing.SizeF availableSize)
		{
			// Measuring at the maximum size and arranging at the desired size brings the section
			// layout boxes up to date before any of them is read.
			this.Owner.Document.Measure(Document.MAX_DOCUMENT_SIZE);
			this.Owner.Document.Arrange(new RectangleF(PointF.Empty, this.Owner.Document.DesiredSize));

			SizeF size = this.Owner.Document.DesiredSize;

			Telerik.WinControls.RichTextEditor.UI.Size desiredSize = size.ToSize();

			// An unbounded dimension falls back to the document's desired size, rounded up; a
			// desired height of 1056.3 becomes 1057.
			if (double.IsPositiveInfinity(availableSize.Height))
			{
				availableSize.Height = (float)Math.Ceiling(desiredSize.Height);
			}

			if (double.IsPositiveInfinity(availableSize.Width))
			{
				availableSize.Width = (float)Math.Ceiling(desiredSize.Width);
			}

			// The canvas takes the document's width but the available height.
			desiredSize.Height = availableSize.Height;

			// The header and footer bodies are invalidated before UpdateUI so they are rebuilt for
			// the section now being shown.
			this.headerFooterContainer.HeaderPresenter.InvalidateBody();
			this.headerFooterContainer.FooterPresenter.InvalidateBody();
			this.headerFooterContainer.UpdateUI(this.GetSectionLayoutBoxToDisplay());

			this.editorCanvas.Width = desiredSize.Width;
			this.editorCanvas.Height = desiredSize.Height;

			// While printing this is the stored rectangle of the current section; otherwise it
			// spans the whole available size from the origin.
			RectangleF viewPort = GetVisibleDocumentRectangle(availableSize);
			SizeF printarea = new SizeF(viewPort.Width, (viewPort.Height));

			if (this.Owner.ShowComments)
			{
				CommentsUILayer layer = this.UILayers.GetLayerByName(DefaultUILayers.CommentsLayer) as CommentsUILayer;
				layer?.DoOnPresentationChanged();
			}

			this.UpdateUILayersViewPortSize(new RectangleF(viewPort.X, viewPort.Y, printarea.Width, printarea.Height));
			this.ArrnageUILayers();

			base.MeasureOverride(availableSize);

			// Returns the available size, with any infinite dimension replaced as above.
			return availableSize;
		}

		protected override System.Drawing.SizeF ArrangeOverride(System.Drawing.SizeF finalSize)
		{
			RectangleF viewPort = GetVisibleDocumentRectangle(finalSize);
			SizeF printarea = new SizeF(viewPort.Width, (viewPort.Height));

			SectionLayoutBox sectionLayoutBox = this.GetSectionLayoutBoxToDisplay();

			// Only the width is recalculated, taking the comment pane's minimum width into account
			// when comments are shown; the height is kept.
			float width = DocumentPrintLayoutPresenter.CalculatePageRectangleWidth(this.Owner.Document, sectionLayoutBox, printarea.Width, (float)this.Owner.CommentPaneMinWidth, this.Owner.ShowComments);
			printarea.Width = width;
			SetEditorCanvasTransform(printarea);

			base.ArrangeOverride(new SizeF(printarea.Width, (printarea.Height)));
			return finalSize;
		}

		private void SetEditorCanvasTransform(SizeF desiredSize)
		{
			// Rotation is needed when the page and the printable area differ in orientation: a
			// 1100×850 page into an 850×1100 area gives true, and the page size is swapped to
			// 850×1100 before scaling.
			bool shouldRotate = (desiredSize.Width > desiredSize.Height) != (this.printableArea.Width > this.printableArea.Height);
			SizeF pageSize = shouldRotate ? new SizeF(desiredSize.Height, desiredSize.Width) : desiredSize;

			float scaling = CalculateScaling(pageSize, this.printableArea);
			editorCanvas.RenderTransformOrigin = new Point(0, 0);
			// A quarter turn about the top-left corner puts the page left of the area, so the
			// offset moves it back by its turned width.
			editorCanvas.UseCenteredAngleTransform = false;
			editorCanvas.AngleTransform = shouldRotate ? 90 : 0;
			editorCanvas.ScaleTransform = new System.Drawing.SizeF(scaling, scaling);
			editorCanvas.PositionOffset = shouldRotate ? new System.Drawing.SizeF(pageSize.Width * scaling, 0) : System.Drawing.SizeF.Empty;
		}

		private RectangleF GetVisibleDocumentRectangle(Size finalSize)
		{
			RectangleF result;
			if (this.IsPrinting)
			{
				// Indexes the snapshot taken in BeginPrint, so currentPrintPage must be below the
				// section count.
				result = printPageSizes[this.currentPrintPage];
			}
			else
			{
				result = new RectangleF(PointF.Empty, new SizeF(finalSize.Width, finalSize.Height));
			}

			return result;
		}

		/// <summary>
		/// Returns a factor of at most 1, and only when printing with ShrinkToPageSize; otherwise
		/// it returns 1. A 1000×800 page in an 850×1100 area gives widthRatio 0.85 and heightRatio
		/// 1, so 0.85.
		/// </summary>
		private float CalculateScaling(SizeF desiredSize, SizeF printableArea)
		{
			if (this.Settings.PrintScaling == PrintScaling.ShrinkToPageSize && this.IsPrinting)
			{
				float widthRatio = 1;
				if (desiredSize.Width > printableArea.Width)
				{
					widthRatio = printableArea.Width / desiredSize.Width;
				}

				float heightRatio = 1;
				if (desiredSize.Height > printableArea.Height)
				{
					heightRatio = printableArea.Height / desiredSize.Height;
				}

				float ratio = Math.Min(widthRatio, heightRatio);
				return ratio;
			}
			return 1;
		}

		#endregion

		#region Drag and Drop

		public void ShowDropMarker(DocumentPosition position)
		{ }
		public void MoveDropMarker(DocumentPosition position)
		{ }
		public void HideDropMarker()
		{ }

		#endregion

		#region Printing

		void BeginPrint()
		{
			this.currentPrintPage = 0;

			// Layout runs before the snapshot so the bounding rectangles are current; the array
			// holds one entry per section.
			this.UpdateEditorLayout();
			this.printPageSizes = new RectangleF[Owner.Document.DocumentLayoutBox.ChildLayoutBoxes.Count];
			int counter = 0;
			foreach (LayoutBox sectionLayoutBox in this.Owner.Document.DocumentLayoutBox.ChildLayoutBoxes)
			{
				this.printPageSizes[counter] = sectionLayoutBox.ControlBoundingRectangle;
				counter++;
			}

			// IsPrinting is turned on only after the snapshot, so the layout pass above still used
			// the full available size.
			IsPrinting = true;
		}

		void EndPrint(PrintCompletedEventArgs e)
		{
			IsPrinting = false;
			this.OnPrintingCompleted(e);
		}

		public void PrintPage(System.Drawing.Graphics graphics,
			int pageNumber,
			System.Drawing.RectangleF drawArea)
		{
			this.OnPrintingStarted();

			this.printableArea = new SizeF(drawArea.Width, drawArea.Height);

			Action measure = () =>
			{
				this.editorCanvas.Measure(drawArea.Size);
				this.editorCanvas.Arrange(new Rect(0, 0, drawArea.Width, drawArea.Height));
			};

			// The first pass lays out the canvas at the draw area size before BeginPrint resets
			// the page to 0.
			measure();

			BeginPrint();

			Exception printingException = null;

			this.editorCanvas.VerticalAlignment = VerticalAlignment.Top;
			this.editorCanvas.HorizontalAlignment = HorizontalAlignment.Left;

			// The requested page is set after BeginPrint's reset, then layout and canvas measuring
			// run again so the section's rectangle, header/footer and transform apply to this
			// page.
			this.currentPrintPage = pageNumber;
			UpdateEditorLayout();
			measure();

			RadGdiGraphics gdiGraphics = new RadGdiGraphics(graphics);
			// The draw area's position and size are truncated to whole pixels for the paint call.
			this.editorCanvas.Paint(gdiGraphics,
				new System.Drawing.Rectangle((int)drawArea.X,
											 (int)drawArea.Y,
											 (int)drawArea.Width,
											 (int)drawArea.Height),
				float.Epsilon, new System.Drawing.SizeF(1, 1), false);

			// IsPrinting is cleared before PrintingCompleted is raised, so handlers see the
			// presenter out of print mode.
			EndPrint(new PrintCompletedEventArgs(printingException));
		}
		public event EventHandler PrintingStarted;

		void OnPrintingStarted()
		{
			// With no subscribers the event is simply not raised.
			if (this.PrintingStarted != null)
			{
				this.PrintingStarted(this, EventArgs.Empty);
			}
		}

		public event EventHandler<PrintCompletedEventArgs> PrintingCompleted;

		void OnPrintingCompleted(PrintCompletedEventArgs e)
		{
			if (this.PrintingCompleted != null)
			{
				this.PrintingCompleted(this, e);
			}
		}

		#endregion
	}
}
