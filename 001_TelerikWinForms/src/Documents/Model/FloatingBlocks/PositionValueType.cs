/*
 * Whether a floating block's position is a numeric offset or an alignment.
 */
namespace Telerik.WinForms.Documents.Model.FloatingBlocks
{
    public enum PositionValueType
    {
        Offset,
        Alignment,
    }
}
