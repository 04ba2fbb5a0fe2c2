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
        public UpdateDocumentLayoutCommandContext(RadDocument document, bool updateOnDo, bool updateOnUndo)
            : base(document)
        {
            this.UpdateOnDo = updateOnDo;
            this.UpdateOnUndo = updateOnUndo;
        }
    }
}
