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
