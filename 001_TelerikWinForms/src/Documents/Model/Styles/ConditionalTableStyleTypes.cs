/*
 * Table regions a conditional table style can format: first and last rows and columns, odd and
 * even banding, and the four corner cells.
 */
namespace Telerik.WinForms.Documents.Model.Styles
{
    public enum ConditionalTableStyleTypes
    {
        FirstRow,
        LastRow,
        FirstColumn,
        LastColumn,
        OddColumnBanding,
        EvenColumnBanding,
        OddRowBanding,
        EvenRowBanding,
        TopRightCell,
        TopLeftCell,
        BottomRightCell,
        BottomLeftCell,
    }
}
