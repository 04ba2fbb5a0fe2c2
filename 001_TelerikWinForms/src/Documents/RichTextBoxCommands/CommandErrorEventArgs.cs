/*
 * Event data pairing a command exception with a Handled flag that handlers can set after
 * construction.
 */
using System;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class CommandErrorEventArgs : EventArgs
    {
        public Exception Exception { get; private set; }
        public bool Handled { get; set; }

        public CommandErrorEventArgs(Exception exception)
        {
            this.Exception = exception;
        }
    }
}
