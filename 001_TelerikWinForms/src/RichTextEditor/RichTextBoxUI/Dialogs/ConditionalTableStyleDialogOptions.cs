/*
 * Names the table regions a conditional table style can format, listed alphabetically, so each
 * member's implicit value follows that order, from BackwardDiagonal = 0 to WholeTable = 20;
 * inserting a member renumbers every one after it.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public enum ConditionalTableStyleDialogOptions
    {
        BackwardDiagonal,
        BandedColumns,
        BandedRows,
        BottomLeftCell,
        BottomRightCell,
        EvenBandedColumns,
        EvenBandedRows,
        EvenColumnBanding,
        EvenRowBanding,
        FirstColumn,
        FirstRow,
        ForwardDiagonal,
        HeaderRow,
        LastColumn,
        LastRow,
        OddColumnBanding,
        OddRowBanding,
        TopLeftCell,
        TopRightCell,
        TotalRow,
        WholeTable,
    }
}
