namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Upright or slanted font face.
    /// </summary>
    public struct FontStyle
    {
        private readonly bool italic;

        internal FontStyle(bool italic)
        {
            this.italic = italic;
        }

        /// <summary>The face of a GDI font style: italic when the flags hold Italic (the other flags are weight and decorations).</summary>
        public static explicit operator FontStyle(System.Drawing.FontStyle style)
        {
            return new FontStyle((style & System.Drawing.FontStyle.Italic) != 0);
        }

        /// <summary>Italic or Regular as GDI font style flags.</summary>
        public static explicit operator System.Drawing.FontStyle(FontStyle style)
        {
            return style.italic ? System.Drawing.FontStyle.Italic : System.Drawing.FontStyle.Regular;
        }

        public static bool operator ==(FontStyle a, FontStyle b)
        {
            return a.italic == b.italic;
        }

        public static bool operator !=(FontStyle a, FontStyle b)
        {
            return !(a == b);
        }

        public override bool Equals(object obj)
        {
            return obj is FontStyle && this == (FontStyle)obj;
        }

        public override int GetHashCode()
        {
            return italic ? 1 : 0;
        }

        public override string ToString()
        {
            return italic ? "Italic" : "Normal";
        }
    }

    public static class FontStyles
    {
        public static FontStyle Normal { get { return new FontStyle(false); } }
        public static FontStyle Italic { get { return new FontStyle(true); } }
    }
}
