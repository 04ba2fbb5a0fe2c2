/*
 * Unit of a table width: automatic, fixed, or percent; Auto is zero.
 */
namespace Telerik.WinForms.Documents.Model
{
    public enum TableWidthUnitType
    {
        Auto = 0,
        Fixed = 1,
        Percent = 2
    }
}
