/*
 * How line spacing is read: automatic, as a minimum, or as an exact value.
 */
namespace Telerik.WinForms.Documents.Model
{
    public enum LineSpacingType
    {
        Auto,
        AtLeast,
        Exact,
    }
}
