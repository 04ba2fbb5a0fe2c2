namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    public enum DocumentNodeType
    {
        Unknown,
        Paragraph,
        Span,
        Table,
        TableRow,
        TableCell,
        OrderedList,
        UnorderedList,
        ListItem,
        LineBreak,
        Image,
        Annotation,
        Container,
        BlockElement,
        CanContainText,
    }
}
