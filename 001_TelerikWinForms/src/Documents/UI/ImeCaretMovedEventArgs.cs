using System;
using System.Drawing;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>Whether the caret takes plain typing or shows an input-method composition.</summary>
    public enum InputStates
    {
        Normal,
        ImeComposition,
    }

    /// <summary>
    /// The caret moved while an input method is active: where it is now (control coordinates),
    /// so the input method can place its composition window next to it.
    /// </summary>
    public class ImeCaretMovedEventArgs : EventArgs
    {
        public ImeCaretMovedEventArgs(RectangleF caretRectangle)
        {
            this.CaretRectangle = caretRectangle;
        }

        public RectangleF CaretRectangle { get; private set; }
    }
}
