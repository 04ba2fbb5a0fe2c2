/*
 * Flags choosing what the Tab key does, from inserting a tab symbol to changing list level or
 * indent, navigating a table or appending a row.
 */
using System;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    [Flags]
    public enum TabCommandBehaviors
    {
        InsertTabSymbol = 0x01,
        ChangeParagraphListLevel = 0x02,
        ChangeParagraphLeftIndent = 0x04,
        NavigateInTable = 0x08,
        AppendTableRow = 0x10,
        
        /// <summary>
        /// Default ORs all five bits, 1+2+4+8+16 = 0x1F, so every listed behavior is on.
        /// </summary>
        Default = InsertTabSymbol | ChangeParagraphListLevel | ChangeParagraphLeftIndent |
            NavigateInTable | AppendTableRow
    }

}
