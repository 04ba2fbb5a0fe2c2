/*
 * Event data that carries the one character a symbol event refers to; it is set only in the
 * constructor.
 */
using System;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.Symbols
{
    public class SymbolEventArgs : EventArgs
    {
        public char Symbol
        {
            get;
            private set;
        }

        public SymbolEventArgs(char symbol)
        {
            this.Symbol = symbol;
        }
    }
}
