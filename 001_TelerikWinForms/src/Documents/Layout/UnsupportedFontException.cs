/*
 * Exception that carries a FontFamily together with a message and an inner exception; the
 * FontFamily can still be reassigned after construction.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Layout
{
    internal class UnsupportedFontException : Exception
    {
        public FontFamily FontFamily
        {
            get;
            set;
        }

        public UnsupportedFontException(FontFamily font, string message, Exception innerException)
            : base(message, innerException)
        {
            this.FontFamily = font;
        }
    }
}
