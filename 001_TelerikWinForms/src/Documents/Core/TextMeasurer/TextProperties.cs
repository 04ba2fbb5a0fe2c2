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
    }
}
