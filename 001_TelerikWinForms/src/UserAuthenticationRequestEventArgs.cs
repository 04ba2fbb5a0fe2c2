using System;

namespace
 Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Provides data for the <see cref="RadDocument.UserAuthenticationRequest" /> event.
    /// </summary> 
    public class UserAuthenticationRequestEventArgs : EventArgs
    {
        /// <summary>
        /// Gets a reference to the document range editing permission information.
        /// </summary> 
        public PermissionRangeInfo PermissionInfo { get; private set; }

        /// <summary>
        /// Gets or sets a value whether the user can modify a content part in the document.
        /// </summary> 
        public bool IsAuthenticated { get; set; }

        /// <summary>
        /// Initializes a new instance of the UserAuthenticationRequestEventArgs class.
        /// </summary>
        /// <param name="permissionInfo">A reference to the document range editing permission information.</param>
        public UserAuthenticationRequestEventArgs(PermissionRangeInfo permissionInfo)
        {
            // PermissionInfo is set only here. Handlers report their decision through
            // IsAuthenticated, which starts out false.
            this.PermissionInfo = permissionInfo;
        }
    }
}
