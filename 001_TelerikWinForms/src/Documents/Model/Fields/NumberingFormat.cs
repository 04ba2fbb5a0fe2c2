/*
 * Number styles for numbered fields: Arabic, dashed Arabic, letters, Roman numerals or hex.
 */
namespace Telerik.WinForms.Documents.Model.Fields
{
    public enum NumberingFormat
    {
        Arabic,
        ArabicDash,
        AlphabeticLower,
        AlphabeticUpper,
        RomanLower,
        RomanUpper,
        Hex
    }
}
