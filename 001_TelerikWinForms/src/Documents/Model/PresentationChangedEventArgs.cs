using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Raised when the document's look changed; says whether an edit of the user caused it
    /// (an edit's end raises it without arguments; only a change the program makes itself says false).
    /// </summary>
    public class PresentationChangedEventArgs : EventArgs
    {
        public PresentationChangedEventArgs()
            : this(true)
        {
        }

        public PresentationChangedEventArgs(bool isUserInitiated)
        {
            this.IsUserInitiated = isUserInitiated;
        }

        public bool IsUserInitiated { get; private set; }
    }
}
