/*
 * Gives the span style for the editor's current formatting. A RadRichTextBox returns its own
 * CurrentSpanStyle. Any other editor gets a fresh Span that copies CurrentEditingStyle.
 */
using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.UI
{
    static class IDocumentEditorExtensions
    {
        public static Span GetCurrentSpanStyle(this IDocumentEditorPresenterContainer editor)
        {
            RadRichTextBox richTextBox = editor as RadRichTextBox;
            if (richTextBox != null)
            {
                return richTextBox.CurrentSpanStyle;
            }
            else
            {
                // A new span is made on each call here, so results for non-RadRichTextBox editors
                // are separate objects.
                Span span = new Span();
                span.CopyPropertiesFromStyle(editor.CurrentEditingStyle);
                return span;
            }
        }
    }
}
