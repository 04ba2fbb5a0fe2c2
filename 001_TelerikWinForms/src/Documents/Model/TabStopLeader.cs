/*
 * Character used to fill the space leading up to a tab stop.
 */
namespace Telerik.WinForms.Documents.Model
{
    public enum TabStopLeader
    {
        None,
        Dot,
        Hyphen,
        Underscore,
        MiddleDot,
    }
}
