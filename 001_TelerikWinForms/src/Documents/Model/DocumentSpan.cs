using FontFamily = Telerik.WinControls.RichTextEditor.UI.FontFamily;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// A span made for a document: the text in the style of the span at the document's caret and
    /// in the given font, ready to be inserted by a command.
    /// </summary>
    internal class DocumentSpan
    {
        private DocumentSpan(Span span)
        {
            this.Span = span;
        }

        public Span Span { get; private set; }

        public static DocumentSpan Create(string text, RadDocument document, FontFamily fontFamily)
        {
            Span style = document.GetCurrentSpanStyle();
            Span span = style == null ? new Span() : new Span(style);
            // The style's properties are copied onto the span as local values, so the new text
            // keeps its look without being tied to the style.
            if (style != null && style.Style != null)
            {
                span.CopyPropertiesFromStyle(style.Style);
                span.Style = null;
            }

            span.FontFamily = fontFamily;
            span.Text = text;
            return new DocumentSpan(span);
        }
    }

    /// <summary>A change of a document that a command carries out through the document's editor.</summary>
    internal abstract class DocumentSpanCommand
    {
        protected DocumentSpanCommand(RadDocument document, DocumentSpan span)
        {
            this.Document = document;
            this.DocumentSpan = span;
        }

        protected RadDocument Document { get; private set; }

        protected DocumentSpan DocumentSpan { get; private set; }

        public abstract void Execute();
    }

    /// <summary>Inserts the span at the caret.</summary>
    internal class InsertInlineCommand : DocumentSpanCommand
    {
        public InsertInlineCommand(RadDocument document, DocumentSpan span)
            : base(document, span)
        {
        }

        public override void Execute()
        {
            new RadDocumentEditor(this.Document).InsertInline(this.DocumentSpan.Span);
        }
    }

    /// <summary>Puts the span in place of the selection, in one undo step (the editor's insert deletes the selection first).</summary>
    internal class ReplaceSelectionContentCommand : DocumentSpanCommand
    {
        public ReplaceSelectionContentCommand(RadDocument document, DocumentSpan span)
            : base(document, span)
        {
        }

        public override void Execute()
        {
            new RadDocumentEditor(this.Document).InsertInline(this.DocumentSpan.Span);
        }
    }

    /// <summary>Runs the commands the editor's windows hand it.</summary>
    internal static class CommandProcessor
    {
        public static void ExecuteCommand(DocumentSpanCommand command)
        {
            command.Execute();
        }
    }
}
