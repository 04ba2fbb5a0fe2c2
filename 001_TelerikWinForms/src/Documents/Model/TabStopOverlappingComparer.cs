/*
 * Treats two tab stops as equal exactly when their Position values match, so hash-based
 * collections keep one stop per position.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model
{
    class TabStopOverlappingComparer : IEqualityComparer<TabStop>
    {
        #region IEqualityComparer<TabStop> Members

        public bool Equals(TabStop x, TabStop y)
        {
            return x.Position == y.Position;
        }

        public int GetHashCode(TabStop tabStop)
        {
            double value = tabStop.Position;
            return value.GetHashCode();
        }

        #endregion
    }
}
