/*
 * Places invisible, clickable rectangles over the text of notes and note reference marks in the
 * visible part of the document. Each viewport update scans visible annotation markers. A note
 * range start gets rectangles over its span's layout boxes, showing the note body as a plain-text
 * tooltip, and a double-click selects and scrolls to the note. A reference mark start gets
 * rectangles whose mouse down goes to the editor. Rectangles come from an object pool, and
 * ResetPooledElementProperties strips handlers, tag, cursor and tooltip before reuse.
 */
namespace Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers
{
    using System.Windows.Forms;

    using Telerik.WinForms.Documents.FormatProviders.Txt;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.Notes;
    using Telerik.WinForms.Documents.UI.UIProviders;
    using Telerik.WinControls.RichTextEditor.UI;

    public class NotesTooltipLayer : PooledDecorationUILayerBase
    {
        /// <summary>
        /// Created once and reused to export each note body as plain text for its tooltip.
        /// </summary>
        readonly TxtFormatProvider txtProvider;
        /// <summary>
        /// Kept from the latest update; the mouse handlers read the editor from it when a click
        /// arrives after the update has finished.
        /// </summary>
        UILayerUpdateContext lastContext;

        /// <summary>
        /// Gets the name of this layer. Used when storing user layers and querying for selected decoration layers of the <see cref="DocumentEditor"/>.
        /// </summary>
        public override string Name
        {
            get { return DefaultUILayers.NotesTooltipLayer; }
        }

        public NotesTooltipLayer(ObjectPool pool)
            : base(pool)
        {
            this.txtProvider = new TxtFormatProvider();
        }

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            lastContext = context;
            foreach (AnnotationMarkerLayoutBox box in context.GetVisibleLayoutBoxes<AnnotationMarkerLayoutBox>())
            {
                NoteRangeStartBase noteStart = box.AssociatedDocumentElement as NoteRangeStartBase;
                if (noteStart != null)
                {
                    foreach (LayoutBox spanBox in noteStart.AssociadedSpan.GetAssociatedLayoutBoxes())
                    {
                        this.DrawNoteSpanBoxRectangle(spanBox, noteStart.Note);
                    }
                    // A marker handled as a note start is not also checked as a reference mark.
                    continue;
                }

                NoteReferenceMarkStart noteReferenceMarkStart = box.AssociatedDocumentElement as NoteReferenceMarkStart;
                if (noteReferenceMarkStart != null)
                {
                    foreach (LayoutBox spanBox in noteReferenceMarkStart.AssociadedSpan.GetAssociatedLayoutBoxes())
                    {
                        DrawNoteReferenceMarkSpanBoxRectangle(spanBox);
                    }
                }
            }
        }

        void DrawNoteReferenceMarkSpanBoxRectangle(LayoutBox spanBox)
        {
            Rectangle decorationElement = this.CreateRectangle(spanBox);
            decorationElement.Cursor = Cursors.Hand;

            Mouse.AddMouseDownHandler(decorationElement, OnNoteNoteReferenceMarkBoxMouseDown);
            this.AddPooledDecorationElement(decorationElement);
        }

        void DrawNoteSpanBoxRectangle(LayoutBox spanBox, Note note)
        {
            Rectangle decorationElement = this.CreateRectangle(spanBox);
            decorationElement.Cursor = Cursors.Hand;

            if (note.Body != null)
            {
                string resultString = txtProvider.Export(note.Body);
                ToolTipService.SetToolTip(decorationElement, UIHelper.WrapToolTipMessage(resultString));
            }

            // The note rides on the element's Tag so the shared handler can tell which note was
            // clicked.
            decorationElement.Tag = note;

            Mouse.AddMouseDownHandler(decorationElement, OnNoteBoxMouseDown);
            this.AddPooledDecorationElement(decorationElement);
        }

        Rectangle CreateRectangle(LayoutBox spanBox)
        {
            Rectangle decorationElement = GetElementFromPool<Rectangle>();
            RectangleF boundingRect = spanBox.ControlBoundingRectangle;
            decorationElement.Width = boundingRect.Width;
            decorationElement.Height = boundingRect.Height;

            Canvas.SetLeft(decorationElement, boundingRect.X);
            Canvas.SetTop(decorationElement, boundingRect.Y);
            // Transparent fill, so the rectangle draws nothing over the text but still carries the
            // hand cursor, tooltip and handlers.
            decorationElement.Fill = new System.Drawing.SolidBrush(Telerik.WinControls.RichTextEditor.UI.Colors.Transparent);
            return decorationElement;
        }

        void OnNoteNoteReferenceMarkBoxMouseDown(object sender, MouseButtonEventArgs args)
        {
            lastContext.Presenter.Owner.CallOnNoteReferenceClicked(args);
        }

        void OnNoteBoxMouseDown(object sender, MouseButtonEventArgs args)
        {
            Rectangle element = (Rectangle)sender;
            // Only double clicks act, and only on elements tagged with a note; the event is then
            // marked handled.
            if (args.ClickCount > 1 && element != null && lastContext != null)
            {
                Note note = element.Tag as Note;
                if (note != null)
                {
                    IDocumentEditorPresenterContainer editor = lastContext.Presenter.Owner;
                    editor.SelectedNote = note;
                    editor.ScrollToNote(note);
                    editor.UpdateEditorLayout();
                    args.Handled = true;
                }
            }

        }

        /// <summary>
        /// A pooled rectangle may have served either kind of box, so both handlers are removed
        /// along with tag, cursor and tooltip; otherwise a reused element could fire a stale
        /// handler or show an old tooltip.
        /// </summary>
        protected override void ResetPooledElementProperties(object element)
        {
            Rectangle decElement = (Rectangle)element;
            Mouse.RemoveMouseDownHandler(decElement, OnNoteBoxMouseDown);
            Mouse.RemoveMouseDownHandler(decElement, OnNoteNoteReferenceMarkBoxMouseDown);
            decElement.ClearValue(Telerik.WinControls.RadElement.TagProperty);
            decElement.ClearValue(FrameworkElement.CursorProperty);
            ToolTipService.SetToolTip(decElement, null);
        }
    }
}
