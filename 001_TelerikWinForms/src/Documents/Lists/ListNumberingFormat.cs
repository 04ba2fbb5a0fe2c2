namespace Telerik.WinForms.Documents.Lists
{
    public enum ListNumberingFormat
    {
        None,
        Bullet,
        Decimal,
        UpperRoman,
        LowerRoman,
        UpperLetter,
        LowerLetter,
    }
}
