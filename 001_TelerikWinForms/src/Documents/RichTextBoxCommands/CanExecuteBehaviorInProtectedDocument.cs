namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Decides whether a command can run when the document is protected.
    /// </summary>
    public enum CanExecuteBehaviorInProtectedDocument
    {
        /// <summary>
        /// The command will always be enabled, even in read-only documents.
        /// </summary>
        Always,

        /// <summary>
        /// The command is enabled when the current position of the editor is inside an editable <see cref="PermissionRange"/>.
        /// </summary>
        InPermissionRange,

        /// <summary>
        /// The command is always disabled in a read-only document.
        /// </summary>
        Never
    }

}
