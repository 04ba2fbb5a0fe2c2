/*
 * Measurement units numbered from 1, covering DIP, point, pica, inch, millimeter, centimeter and
 * twip.
 */
using Telerik.WinForms.Documents.Layout;
using System.Windows.Forms;

namespace Telerik.WinForms.Documents.Model
{
    public enum UnitTypes
    {
        DIP = 1,
        Point = 2,
        Pica = 3,
        Inch = 4,
        Mm = 5,
        Cm = 6,
        Twip = 7,
    }
}
