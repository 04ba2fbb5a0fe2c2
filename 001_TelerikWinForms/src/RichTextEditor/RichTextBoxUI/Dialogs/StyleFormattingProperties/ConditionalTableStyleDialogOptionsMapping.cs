/*
 * Translates a table-style dialog option into the conditional style type it edits, through one
 * static try-style method. Each option that has a case yields true and its matching type. Any
 * other value yields false with FirstRow as a placeholder, so callers must check the result before
 * using the type.
 */
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
    class ConditionalTableStyleDialogOptionsMapping
    {
        /// <summary>
        /// Works like TryParse: the out value is always assigned but is meaningful only when the
        /// result is true; for example, TotalRow gives LastRow and true.
        /// </summary>
        public static bool ConvertOptionToType(ConditionalTableStyleDialogOptions option, out ConditionalTableStyleTypes type)
        {
            switch (option)
            {
                // The dialog's header and total rows are the table's first and last rows.
                case ConditionalTableStyleDialogOptions.HeaderRow:
                    type = ConditionalTableStyleTypes.FirstRow;
                    return true;

                case ConditionalTableStyleDialogOptions.TotalRow:
                    type = ConditionalTableStyleTypes.LastRow;
                    return true;

                case ConditionalTableStyleDialogOptions.FirstColumn:
                    type = ConditionalTableStyleTypes.FirstColumn;
                    return true;

                case ConditionalTableStyleDialogOptions.LastColumn:
                    type = ConditionalTableStyleTypes.LastColumn;
                    return true;

                // Plain banding options map to the odd bands and the Even options to the even
                // bands, so BandedRows gives OddRowBanding.
                case ConditionalTableStyleDialogOptions.BandedColumns:
                    type = ConditionalTableStyleTypes.OddColumnBanding;
                    return true;

                case ConditionalTableStyleDialogOptions.EvenBandedColumns:
                    type = ConditionalTableStyleTypes.EvenColumnBanding;
                    return true;

                case ConditionalTableStyleDialogOptions.BandedRows:
                    type = ConditionalTableStyleTypes.OddRowBanding;
                    return true;

                case ConditionalTableStyleDialogOptions.EvenBandedRows:
                    type = ConditionalTableStyleTypes.EvenRowBanding;
                    return true;

                // The diagonal options stand for corner cells: BackwardDiagonal maps to
                // TopRightCell and ForwardDiagonal to TopLeftCell.
                case ConditionalTableStyleDialogOptions.BackwardDiagonal:
                    type = ConditionalTableStyleTypes.TopRightCell;
                    return true;

                case ConditionalTableStyleDialogOptions.ForwardDiagonal:
                    type = ConditionalTableStyleTypes.TopLeftCell;
                    return true;

                case ConditionalTableStyleDialogOptions.BottomRightCell:
                    type = ConditionalTableStyleTypes.BottomRightCell;
                    return true;

                case ConditionalTableStyleDialogOptions.BottomLeftCell:
                    type = ConditionalTableStyleTypes.BottomLeftCell;
                    return true;

                // Any option without a case lands here and returns false; FirstRow only satisfies
                // the out parameter.
                default:
                    type = ConditionalTableStyleTypes.FirstRow;
                    return false;
            }
        }
    }
}
