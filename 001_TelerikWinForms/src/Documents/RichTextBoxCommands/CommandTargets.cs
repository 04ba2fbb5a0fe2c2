/*
 * Flags naming where a rich text command applies; All ORs every named target into one mask.
 */
using System;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    [Flags]
    public enum CommandTargets
    {
        DocumentBody = 0,
        HeaderFooter = 1,
        Comment = 2,
        Note = 3,
        All = DocumentBody | HeaderFooter | Comment | Note
    }

}
