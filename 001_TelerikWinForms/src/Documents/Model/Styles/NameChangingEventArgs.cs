using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Contains information about a style name change.
    /// </summary>
    public class NameChangingEventArgs : EventArgs
    {
        /// <summary>
        /// Gets the old name of the style.
        /// </summary>
        /// <value>The name of the old style.</value>
        public string OldName { get; private set; }

        /// <summary>
        /// Gets the new name of the style.
        /// </summary>
        /// <value>The name of the new style.</value>
        public string NewName { get; private set; }

        /// <summary>
        /// Creates a new <see cref="NameChangingEventArgs"/>.
        /// </summary>
        /// <param name="oldName">The old name of the style.</param>
        /// <param name="newName">The new name of the style.</param>
        public NameChangingEventArgs(string oldName, string newName)
        {
            // Both names are stored as given; null or equal names are not rejected.
            this.OldName = oldName;
            this.NewName = newName;
        }
    }
}
