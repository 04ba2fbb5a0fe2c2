namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// How the HTML export writes formatting: in a style sheet with class names, or on each element.
    /// </summary>
    public enum StylesExportMode
    {
        Class,
        Inline,
        // The name the editor dialog (019) sets; the same mode as Class.
        Classes = Class,
    }
}
