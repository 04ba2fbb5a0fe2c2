using System;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>Whether a validation error was added or cleared.</summary>
    public enum ValidationErrorEventAction
    {
        Added,
        Removed,
    }

    /// <summary>
    /// A value bound to the editor (through a data provider) that could not be imported or
    /// exported: the exception and the value that caused it.
    /// </summary>
    public class ValidationErrorEventArgs : EventArgs
    {
        public ValidationErrorEventArgs(Exception exception, object errorContent)
            : this(exception, errorContent, ValidationErrorEventAction.Added)
        {
        }

        public ValidationErrorEventArgs(Exception exception, object errorContent, ValidationErrorEventAction action)
        {
            this.Exception = exception;
            this.ErrorContent = errorContent;
            this.Action = action;
        }

        public Exception Exception { get; private set; }

        public object ErrorContent { get; private set; }

        public ValidationErrorEventAction Action { get; private set; }
    }
}
