namespace Telerik.WinForms.Documents.UI.TextBlocks
{
    /// <summary>How text blocks draw their text.</summary>
    public enum TextBlockRenderingMode
    {
        /// <summary>GDI text output (TextRenderer), character by character as laid out.</summary>
        GDI,

        /// <summary>GDI+ text output (Graphics.DrawString).</summary>
        GDIPlus,
    }
}
