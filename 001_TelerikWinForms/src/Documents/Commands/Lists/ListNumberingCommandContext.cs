using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands.Lists
{
    /// <summary>
    /// Holds only the document; the list commands read the caret paragraph at run time.
    /// </summary>
    internal class ListNumberingCommandContext : DocumentCommandContextBase
    {
        public ListNumberingCommandContext(RadDocument document)
            : base(document)
        {
        }
    }
}
