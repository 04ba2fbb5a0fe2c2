namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Defines how data in isolated storage is scoped with respect to application instances, users, and domains.
    /// </summary>
    public enum IsolatedStorageScope
    {
        /// <summary>
        /// Data is isolated using standard application identity (similar to a couple 'Application name' and 'Company'
        /// folders) and may be accessed regardless of the current user or domain.
        /// </summary>
        Application = 0,

        /// <summary>
        /// Data is partitioned by web origin (site) and may be accessed regardless of application instance or current user.
        /// </summary>
        Site = 1
    }
}
