/*
 * Holds tracing hooks for saving, opening, printing, hyperlink navigation, mail merge and comment
 * insertion or deletion in the rich text editor. Every method body is empty, so each call returns
 * at once and has no effect on the editor or on its arguments.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinControls.RichTextEditor.UI
{
    internal static class RichTextBoxAnalyticsHelper
    {
        internal static void TraceSaveDocument(RadRichTextBox radRichTextBox, string extension)
        {
        }

        internal static void TraceOpenDocument(RadRichTextBox radRichTextBox, string extension)
        {
        }

        internal static void TracePrint(RadRichTextBox radRichTextBox)
        {
        }

        internal static void TraceHyperlinkNavigation(RadRichTextBox radRichTextBox)
        {
        }

        internal static void TraceMailMerge(RadRichTextBox editor)
        {
        }

        internal static void TraceCommentInserted(RadRichTextBox radRichTextBox)
        {
        }

        internal static void TraceCommentDeleted(RadRichTextBox radRichTextBox)
        {
        }
    }
}
