/*
 * Reports that printing finished, along with any exception raised while printing.
 */
using System;

namespace Telerik.WinForms.Documents.UI
{
    public class PrintCompletedEventArgs : EventArgs
    {
        public Exception Error { get; private set; }

        public PrintCompletedEventArgs(Exception exception)
        {
            Error = exception;
        }
    }
}
