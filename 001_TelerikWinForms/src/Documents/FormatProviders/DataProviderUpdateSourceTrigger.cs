/*
 * Lists the moments at which a data provider exports the document into its bytes.
 */
namespace Telerik.WinForms.Documents.FormatProviders
{
    public enum DataProviderUpdateSourceTrigger
    {
        PropertyChanged,
        LostFocus,
        Explicit
    }
}
