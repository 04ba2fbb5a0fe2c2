using System;
using System.Linq;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// Represents a bag of floats that measures the Minimum and Maximum width of a box in which it consolidates the widths of its containing boxes.
    /// </summary>
    internal class MinMaxWidths
    {
        #region Constructor
        
        public MinMaxWidths(float minWidth, float maxWidth)
        {
            MinWidth = minWidth;
            MaxWidth = maxWidth;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Shared instance; it is safe to share because the setters are private.
        /// </summary>
        public static readonly MinMaxWidths MIN_VALUE = new MinMaxWidths(0, 0);

        public float MinWidth { get; private set; }

        public float MaxWidth { get; private set; }

        #endregion

        #region Methods

        /// <summary>
        /// Takes the larger value for each bound separately. For example, (10, 50) and (20, 30)
        /// give (20, 50).
        /// </summary>
        public static MinMaxWidths Max(MinMaxWidths a, MinMaxWidths b)
        {
            return new MinMaxWidths(Math.Max(a.MinWidth, b.MinWidth), Math.Max(a.MaxWidth, b.MaxWidth));
        }
        
        #endregion
    }
}
