/*
 * A List<double> with a freeze flag and a space-separated text form; Freeze only sets IsFrozen.
 */
using System.Collections.Generic;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// A list of numbers, e.g. a dash pattern.
    /// </summary>
    public class DoubleCollection : List<double>
    {
        public DoubleCollection()
        {
        }

        public DoubleCollection(IEnumerable<double> values)
            : base(values)
        {
        }

        public bool IsFrozen { get; private set; }

        public void Freeze()
        {
            IsFrozen = true;
        }

        public override string ToString()
        {
            // Joins the values with single spaces, formatting each in the current culture: {4,
            // 2.5} gives "4 2.5" where the decimal mark is a point.
            return string.Join(" ", this);
        }
    }
}
