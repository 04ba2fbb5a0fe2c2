using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands.Lists
{
    /// <summary>
    /// Holds the document; the list commands read the caret paragraph at run time. Continuing
    /// also keeps the style the merged list had, for its undo.
    /// </summary>
    internal class ListNumberingCommandContext : DocumentCommandContextBase
    {
        public ListStyle ListStyleBefore
        {
            get;
            set;
        }

        public ListNumberingCommandContext(RadDocument document)
            : base(document)
        {
        }
    }
}
