/*
 * Enumerates three section break kinds: next page, odd page, even page.
 */
namespace Telerik.WinForms.Documents.Model
{
    public enum SectionBreakType
    {
        NextPage,
        OddPage,
        EvenPage,
    }
}
