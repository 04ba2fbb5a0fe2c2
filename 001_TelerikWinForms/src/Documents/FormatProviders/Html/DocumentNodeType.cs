namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>The roles a tag plays; a tag can have several (a list item is also a paragraph), so the values are flags.</summary>
    [System.Flags]
    public enum DocumentNodeType
    {
        Unknown = 0,
        Paragraph = 1,
        Span = 2,
        Table = 4,
        TableRow = 8,
        TableCell = 16,
        OrderedList = 32,
        UnorderedList = 64,
        ListItem = 128,
        LineBreak = 256,
        Image = 512,
        Annotation = 1024,
        Container = 2048,
        BlockElement = 4096,
        CanContainText = 8192,
    }
}
