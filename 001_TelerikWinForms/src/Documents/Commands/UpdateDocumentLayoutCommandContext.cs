using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands
{
    /// <summary>
    /// Flags choosing whether the layout is refreshed on do, on undo, both or neither.
    /// </summary>
    internal class UpdateDocumentLayoutCommandContext : DocumentCommandContextBase
    {
        public bool UpdateOnDo { get; set; }
        public bool UpdateOnUndo { get; set; }

        /// <summary>
        /// Both flags are set here and can change after construction.
        /// </summary>
        /// <summary>Updates the layout when the command is done and when it is undone.</summary>
        public UpdateDocumentLayoutCommandContext(RadDocument document, bool updateLayout = true)
            : this(document, updateLayout, updateLayout)
        {
        }

        public UpdateDocumentLayoutCommandContext(RadDocument document, bool updateOnDo, bool updateOnUndo)
            : base(document)
        {
            this.UpdateOnDo = updateOnDo;
            this.UpdateOnUndo = updateOnUndo;
        }
    }
}
