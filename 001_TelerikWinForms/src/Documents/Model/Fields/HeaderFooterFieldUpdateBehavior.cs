/*
 * Whether header and footer fields update on showing or only when explicitly asked.
 */
namespace Telerik.WinForms.Documents.Model.Fields
{
    internal enum HeaderFooterFieldUpdateBehavior
    {
        OnShowing,
        Explicit
    }
}
