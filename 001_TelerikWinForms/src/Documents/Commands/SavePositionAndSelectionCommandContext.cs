using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands
{
    /// <summary>
    /// Context of the command that only records the caret position and selection for undo (kept by the base).
    /// </summary>
    internal class SavePositionAndSelectionCommandContext : DocumentCommandContextBase
    {
        public SavePositionAndSelectionCommandContext(RadDocument document)
            : base(document)
        {
        }
    }
}
