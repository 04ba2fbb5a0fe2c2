/*
 * Names the variant of a header or footer: Default, First or Even.
 */
namespace Telerik.WinForms.Documents.Model
{
    public enum HeaderFooterType
    {
        Default,
        First,
        Even,
    }
}
