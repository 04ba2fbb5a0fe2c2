namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders
{
    /// <summary>
    /// Sizes of a double border: two lines of the border's width with a gap of the same width between them.
    /// </summary>
    internal static class DoubleBorderHelper
    {
        /// <summary>
        /// The smallest total width of a double border: two one-pixel lines and a one-pixel gap.
        /// </summary>
        public const float DefaultBorderSize = 3;

        /// <summary>
        /// The factor from the width of one line to the width the double border takes (line, gap, line).
        /// </summary>
        public static float GetBorderThicknessCoefficient(double thickness)
        {
            return 3;
        }
    }
}
