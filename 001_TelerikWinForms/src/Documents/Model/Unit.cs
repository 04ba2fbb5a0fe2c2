/*
 * Converts lengths by scaling through a common inch: each unit has a per-inch count, and a value
 * is multiplied by the target's count and divided by the source's. UnitToDip and DipToUnit
 * dispatch on UnitTypes to these paired methods.
 */
using System;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Converts lengths between device-independent pixels (1/96 inch) and the other units the document formats use.
    /// </summary>
    public static class Unit
    {
        /// <summary>
        /// For example, 96 DIPs equal 72 points, 1440 twips, 914400 EMUs and 2.54 centimeters, so
        /// one DIP is 0.75 points, 15 twips and 9525 EMUs.
        /// </summary>
        private const double DipPerInch = 96.0;
        private const double PointPerInch = 72.0;
        private const double TwipPerInch = 1440.0;
        private const double EmuPerInch = 914400.0;
        private const double CmPerInch = 2.54;

        public static double DipToPoint(double value) { return value * PointPerInch / DipPerInch; }
        /// <summary>
        /// The integer variants use Math.Round's default round-half-to-even, so DipToPointI(2) =
        /// Math.Round(1.5) = 2, but DipToPointI(6) = Math.Round(4.5) = 4.
        /// </summary>
        public static int DipToPointI(double value) { return (int)Math.Round(DipToPoint(value)); }
        public static double PointToDip(double value) { return value * DipPerInch / PointPerInch; }
        /// <summary>
        /// A pica is 12 points, so PicaToDip(1) = PointToDip(12) = 16.
        /// </summary>
        public static double PicaToDip(double value) { return PointToDip(value * 12); }
        public static double DipToPica(double value) { return DipToPoint(value) / 12; }
        public static double DipToTwip(double value) { return value * TwipPerInch / DipPerInch; }
        public static int DipToTwipI(double value) { return (int)Math.Round(DipToTwip(value)); }
        public static float DipToTwipF(double value) { return (float)DipToTwip(value); }
        public static double TwipToDip(double value) { return value * DipPerInch / TwipPerInch; }
        public static float TwipToDipF(double value) { return (float)TwipToDip(value); }
        public static int TwipToDipI(double value) { return (int)Math.Round(TwipToDip(value)); }
        public static double DipToEmu(double value) { return value * EmuPerInch / DipPerInch; }
        public static double EmuToDip(double value) { return value * DipPerInch / EmuPerInch; }
        public static double InchToDip(double value) { return value * DipPerInch; }
        public static double DipToInch(double value) { return value / DipPerInch; }
        public static double CmToDip(double value) { return value / CmPerInch * DipPerInch; }
        public static double DipToCm(double value) { return value / DipPerInch * CmPerInch; }
        /// <summary>
        /// Millimeters go through centimeters: MmToDip(25.4) = CmToDip(2.54) = 96.
        /// </summary>
        public static double MmToDip(double value) { return CmToDip(value / 10); }
        public static double DipToMm(double value) { return DipToCm(value) * 10; }

        public static double UnitToDip(double value, UnitTypes unitType)
        {
            switch (unitType)
            {
                case UnitTypes.Point: return PointToDip(value);
                case UnitTypes.Pica: return PicaToDip(value);
                case UnitTypes.Inch: return InchToDip(value);
                case UnitTypes.Mm: return MmToDip(value);
                case UnitTypes.Cm: return CmToDip(value);
                case UnitTypes.Twip: return TwipToDip(value);
                // Any other UnitTypes value is treated as already in DIPs and returned unchanged.
                default: return value;
            }
        }

        public static double DipToUnit(double value, UnitTypes unitType)
        {
            switch (unitType)
            {
                case UnitTypes.Point: return DipToPoint(value);
                case UnitTypes.Pica: return DipToPica(value);
                case UnitTypes.Inch: return DipToInch(value);
                case UnitTypes.Mm: return DipToMm(value);
                case UnitTypes.Cm: return DipToCm(value);
                case UnitTypes.Twip: return DipToTwip(value);
                // Each case here inverts the matching case in UnitToDip, so converting to DIPs and
                // back returns the input up to floating-point error.
                default: return value;
            }
        }
    }
}
