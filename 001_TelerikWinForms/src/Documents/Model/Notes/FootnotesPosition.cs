/*
 * Footnote placement; the page bottom is the only listed option.
 */
namespace Telerik.WinForms.Documents.Model.Notes
{
    public enum FootnotesPosition
    {
       PageBottom 
    }
}
