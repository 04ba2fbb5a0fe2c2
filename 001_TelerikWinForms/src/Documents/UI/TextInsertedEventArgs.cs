/*
 * Carries inserted text together with two flags, ShouldPersist and ShouldStartNewComposition. The
 * constructor sets all three once, and the private setters keep them unchanged afterwards.
 */
using System;

namespace Telerik.WinForms.Documents.UI
{
    public class TextInsertedEventArgs : EventArgs
    {
        public TextInsertedEventArgs(string text, bool shouldPersist, bool shouldStartNewComposition)
        {
            this.Text = text;
            this.ShouldPersist = shouldPersist;
            this.ShouldStartNewComposition = shouldStartNewComposition;
        }

        public string Text
        {
            get;
            private set;
        }

        public bool ShouldPersist
        {
            get;
            private set;
        }

        public bool ShouldStartNewComposition
        {
            get;
            private set;
        }
    }
}
