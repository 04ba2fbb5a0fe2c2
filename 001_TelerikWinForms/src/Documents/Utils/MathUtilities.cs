using System;
using System.Text;

namespace Telerik.WinForms
{
    internal static class MathUtilities
    {
        private static readonly int[] RomanValues = { 1000, 900, 500, 400, 100, 90, 50, 40, 10, 9, 5, 4, 1 };
        private static readonly string[] RomanDigits = { "m", "cm", "d", "cd", "c", "xc", "l", "xl", "x", "ix", "v", "iv", "i" };

        /// <summary>
        /// The value limited to the range and rounded to the number of decimals.
        /// </summary>
        public static double Clamp(double value, double min, double max, int decimals)
        {
            return Math.Round(Math.Max(min, Math.Min(max, value)), decimals);
        }

        /// <summary>
        /// The number in lower-case roman numerals (4 -> "iv", 1990 -> "mcmxc"); empty for numbers below 1.
        /// </summary>
        public static string IntegerToRomanString(int number)
        {
            StringBuilder result = new StringBuilder();
            for (int i = 0; i < RomanValues.Length && number > 0; i++)
            {
                while (number >= RomanValues[i])
                {
                    result.Append(RomanDigits[i]);
                    number -= RomanValues[i];
                }
            }

            return result.ToString();
        }
    }
}
