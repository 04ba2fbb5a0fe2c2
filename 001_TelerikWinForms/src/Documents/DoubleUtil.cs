/*
 * Compares doubles with a tolerance that grows with the size of the operands. The point, size and
 * rectangle overloads compare each field with AreClose, and the ordering helpers combine a plain
 * comparison with AreClose. IsZero instead uses a fixed bound.
 */
using System;

namespace Telerik.WinForms.Documents
{
    /// <summary>
    /// Compares layout measures with a small tolerance, so rounding noise does not count as a difference.
    /// </summary>
    internal static class DoubleUtil
    {
        private const double Epsilon = 1e-6;

        public static bool AreClose(double a, double b)
        {
            // The exact test also catches equal infinities, where the subtraction below would give
            // NaN and the comparison would fail.
            if (a == b)
            {
                return true;
            }

            // The tolerance is the magnitudes plus a floor of 10, times 1e-6. For 100 and
            // 100.00005 it is about 0.00021, so the two count as close. For 0 and 0.000005 it is
            // about 0.00001, and the gap of 0.000005 is under it.
            double tolerance = (Math.Abs(a) + Math.Abs(b) + 10.0) * Epsilon;
            return Math.Abs(a - b) < tolerance;
        }

        public static bool AreClose(Model.PointF a, Model.PointF b)
        {
            return AreClose(a.X, b.X) && AreClose(a.Y, b.Y);
        }

        public static bool AreClose(Model.SizeF a, Model.SizeF b)
        {
            return AreClose(a.Width, b.Width) && AreClose(a.Height, b.Height);
        }

        public static bool AreClose(Model.RectangleF a, Model.RectangleF b)
        {
            return AreClose(a.X, b.X) && AreClose(a.Y, b.Y) && AreClose(a.Width, b.Width) && AreClose(a.Height, b.Height);
        }

        public static bool IsZero(double value)
        {
            // The fixed bound is 1e-5, the tolerance AreClose gives two values near zero.
            return Math.Abs(value) < 10.0 * Epsilon;
        }

        public static bool LessThan(double a, double b)
        {
            // The result is true only when a is below b by more than the tolerance, so values
            // within it are not ordered.
            return a < b && !AreClose(a, b);
        }

        public static bool LessThanOrClose(double a, double b)
        {
            return a < b || AreClose(a, b);
        }

        public static bool GreaterThanOrClose(double a, double b)
        {
            return a > b || AreClose(a, b);
        }
    }
}
