namespace Telerik.WinForms.Documents.Model
{
    public enum DocumentProtectionMode
    {
        ReadOnly,
        AllowComments,
    }
}
