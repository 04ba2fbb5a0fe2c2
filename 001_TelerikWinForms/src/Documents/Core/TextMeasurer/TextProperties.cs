namespace Telerik.WinForms.Documents.Core.TextMeasurer
{
    /// <summary>
    /// The text to measure, its font size (DIP) and its place in the word.
    /// </summary>
    public class TextProperties
    {
        public TextProperties(string text, double size, SubStringPosition subStringPosition)
        {
            this.Text = text;
            this.Size = size;
            this.SubStringPosition = subStringPosition;
        }

        public string Text { get; private set; }

        public double Size { get; private set; }

        public SubStringPosition SubStringPosition { get; private set; }

        /// <summary>
        /// Right-to-left when the first character with a strong direction is Hebrew, Arabic or
        /// another right-to-left script; left-to-right otherwise.
        /// </summary>
        public Telerik.WinControls.RichTextEditor.UI.FlowDirection FlowDirection
        {
            get
            {
                foreach (char c in this.Text ?? string.Empty)
                {
                    if (IsRightToLeft(c))
                    {
                        return Telerik.WinControls.RichTextEditor.UI.FlowDirection.RightToLeft;
                    }

                    if (char.IsLetter(c))
                    {
                        return Telerik.WinControls.RichTextEditor.UI.FlowDirection.LeftToRight;
                    }
                }

                return Telerik.WinControls.RichTextEditor.UI.FlowDirection.LeftToRight;
            }
        }

        internal static bool IsRightToLeft(char c)
        {
            return (c >= '\u0590' && c <= '\u08FF') || (c >= '\uFB1D' && c <= '\uFDFF') || (c >= '\uFE70' && c <= '\uFEFF');
        }
    }
}
