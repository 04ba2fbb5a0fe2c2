/*
 * Event arguments with a settable Handled flag and CurrentUser value.
 */
namespace Telerik.WinForms.Documents.Model
{
    using System;

    public class RequestCurrentUserInfoEventArgs : EventArgs
    {
        public bool Handled { get; set; }

        public UserInfo CurrentUser { get; set; }
    }
}
