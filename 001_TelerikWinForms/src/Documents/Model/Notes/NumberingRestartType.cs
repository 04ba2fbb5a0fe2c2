/*
 * When note numbering restarts: never, on each page, or on each section.
 */
namespace Telerik.WinForms.Documents.Model.Notes
{
    public enum NumberingRestartType
    {
        Continuous,
        EachPage,
        EachSection
    }
}
