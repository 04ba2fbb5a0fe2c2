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
}
