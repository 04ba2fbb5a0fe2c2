/*
 * Whom a permission range covers: everyone, a group, or one individual.
 */
namespace Telerik.WinForms.Documents.Model
{
    public enum PermissionType
    {
        Everyone,
        Group,
        Individual
    }
}
