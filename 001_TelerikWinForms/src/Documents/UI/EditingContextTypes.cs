/*
 * Flags for the editing context; Text is zero, and Table and HeaderFooter are separate bits.
 */
using System;

namespace Telerik.WinForms.Documents.UI
{
    [Flags]
    public enum EditingContextTypes
    {
        Text = 0,
        Table = 0x1,
        HeaderFooter = 0x2
    }
}
