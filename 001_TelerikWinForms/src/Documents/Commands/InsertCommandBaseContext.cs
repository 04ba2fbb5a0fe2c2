using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands
{
    /// <summary>
    /// Context of an insert command: where the inserted content starts and ends, anchored to layout box
    /// indexes so undo can find the range again.
    /// </summary>
    internal abstract class InsertCommandBaseContext : DocumentCommandContextBase
    {
        protected InsertCommandBaseContext(RadDocument document)
            : base(document)
        {
        }

        public DocumentPosition StartPosition { get; set; }

        public DocumentPosition EndPosition { get; set; }
    }
}
