/*
 * Decides whether a permission range may be edited, and raises an event when authentication data
 * changes.
 */
using System;

namespace Telerik.WinForms.Documents.Model {
    public interface IProtectionAuthenticationProvider {
        bool CanEdit(PermissionRangeInfo permissionInfo);
        event EventHandler AuthenticationDataChanged; 
    }
}
