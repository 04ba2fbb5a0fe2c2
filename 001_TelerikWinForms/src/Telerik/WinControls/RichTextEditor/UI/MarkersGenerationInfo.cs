using Telerik.WinForms.Documents.Model;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// How the ruler ticks are laid out for a unit: ticks are placed every <see cref="Increment"/> units,
    /// every <see cref="NumberMarker"/>-th tick shows its value, every <see cref="BigMarker"/>-th tick is
    /// long and every <see cref="SmallMarker"/>-th tick is short (the others are left out).
    /// </summary>
    internal class MarkersGenerationInfo
    {
        public MarkersGenerationInfo(double increment, int numberMarker, int bigMarker, int smallMarker)
        {
            this.Increment = increment;
            this.NumberMarker = numberMarker;
            this.BigMarker = bigMarker;
            this.SmallMarker = smallMarker;
        }

        public double Increment { get; private set; }

        public int NumberMarker { get; private set; }

        public int BigMarker { get; private set; }

        public int SmallMarker { get; private set; }
    }

    internal static class MarkersGenerationInfos
    {
        // Inches: eighths, a number each inch, long ticks each half inch.
        private static readonly MarkersGenerationInfo Inch = new MarkersGenerationInfo(0.125, 8, 4, 1);
        // Centimeters: quarters, a number each centimeter, long ticks each half centimeter.
        private static readonly MarkersGenerationInfo Centimeter = new MarkersGenerationInfo(0.25, 4, 2, 1);
        private static readonly MarkersGenerationInfo Millimeter = new MarkersGenerationInfo(2.5, 4, 2, 1);
        private static readonly MarkersGenerationInfo Point = new MarkersGenerationInfo(6, 12, 6, 1);
        private static readonly MarkersGenerationInfo Pica = new MarkersGenerationInfo(1, 6, 3, 1);
        private static readonly MarkersGenerationInfo Dip = new MarkersGenerationInfo(12, 8, 4, 1);
        private static readonly MarkersGenerationInfo Twip = new MarkersGenerationInfo(180, 8, 4, 1);

        public static MarkersGenerationInfo GetMarkersGenerationInfo(UnitTypes unitType)
        {
            switch (unitType)
            {
                case UnitTypes.Cm:
                    return Centimeter;
                case UnitTypes.Mm:
                    return Millimeter;
                case UnitTypes.Point:
                    return Point;
                case UnitTypes.Pica:
                    return Pica;
                case UnitTypes.DIP:
                    return Dip;
                case UnitTypes.Twip:
                    return Twip;
                default:
                    return Inch;
            }
        }
    }
}
