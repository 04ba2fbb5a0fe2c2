namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The non-printing characters the editor can show: paragraph mark, tab, breaks and spaces.
    /// </summary>
    public enum FormattingSymbols
    {
        None,
        Enter,
        Tab,
        PageBreak,
        LineBreak,
        Space,
        SpaceCharacter,
    }

    /// <summary>
    /// Formatting symbols grouped by how the exporters treat them. Flowin is the symbol that flows in
    /// the text as a character does (a typed space), so it is highlighted with the words around it.
    /// </summary>
    public static class FormattingSymbolType
    {
        public const FormattingSymbols Flowin = FormattingSymbols.Space;
    }
}
