using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Raised when the document's look changed; says whether an edit of the user caused it.
    /// </summary>
    public class PresentationChangedEventArgs : EventArgs
    {
        public PresentationChangedEventArgs()
            : this(false)
        {
        }

        public PresentationChangedEventArgs(bool isUserInitiated)
        {
            this.IsUserInitiated = isUserInitiated;
        }

        public bool IsUserInitiated { get; private set; }
    }
}
