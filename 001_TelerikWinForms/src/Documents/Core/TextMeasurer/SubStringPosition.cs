namespace Telerik.WinForms.Documents.Core.TextMeasurer
{
    /// <summary>
    /// Where measured text lies in the word it was cut from (layout measures parts of words when it breaks
    /// lines).
    /// </summary>
    public enum SubStringPosition
    {
        None,
        Start,
        Middle,
        End,
    }
}
