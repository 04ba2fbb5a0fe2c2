using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// A change of the document's permission ranges: the ranges of some users added and those of
    /// others removed, carried out by the document's editor as one undo step.
    /// </summary>
    internal class PermissionsCommand
    {
        private readonly RadDocument document;
        private readonly IEnumerable<PermissionRangeInfo> permissionsToAdd;
        private readonly IEnumerable<PermissionRangeInfo> permissionsToRemove;

        public PermissionsCommand(RadDocument document, IEnumerable<PermissionRangeInfo> permissionsToAdd, IEnumerable<PermissionRangeInfo> permissionsToRemove)
        {
            this.document = document;
            this.permissionsToAdd = permissionsToAdd;
            this.permissionsToRemove = permissionsToRemove;
        }

        public void Execute()
        {
            new RadDocumentEditor(this.document).UpdatePermissionRanges(this.permissionsToAdd, this.permissionsToRemove);
        }
    }

    public partial class RadDocument
    {
        /// <summary>Carries out a change of the document.</summary>
        internal void ExecuteChange(PermissionsCommand change)
        {
            change.Execute();
        }
    }
}
