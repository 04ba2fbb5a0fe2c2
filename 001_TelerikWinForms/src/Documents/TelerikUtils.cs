using System;
using System.ComponentModel;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents
{
    /// <summary>
    /// General helpers of the editor.
    /// </summary>
    internal static class TelerikUtils
    {
        public static bool EnumTryParse<T>(string value, out T result) where T : struct
        {
            return Enum.TryParse(value, true, out result) && Enum.IsDefined(typeof(T), result);
        }

        public static bool EnumTryParse<T>(string value, bool ignoreCase, out T result) where T : struct
        {
            return Enum.TryParse(value, ignoreCase, out result) && Enum.IsDefined(typeof(T), result);
        }

        public static void Swap<T>(ref T first, ref T second)
        {
            T temp = first;
            first = second;
            second = temp;
        }

        public static bool IsInDesignMode()
        {
            return LicenseManager.UsageMode == LicenseUsageMode.Designtime;
        }

        /// <summary>
        /// The letters and digits of the text, e.g. "Heading 1" gives "Heading1".
        /// </summary>
        public static string StripString(string value)
        {
            return new string((value ?? string.Empty).Where(char.IsLetterOrDigit).ToArray());
        }

        /// <summary>
        /// List numbering with letters: 1..26 give a..z, then 27 gives aa, 28 bb, and so on.
        /// </summary>
        public static string IntegerToLetterString(int number)
        {
            if (number <= 0)
            {
                return string.Empty;
            }

            char letter = (char)('a' + (number - 1) % 26);
            return new string(letter, (number - 1) / 26 + 1);
        }

        /// <summary>
        /// The first name "Style1", "Style2" ... that the repository does not hold yet.
        /// </summary>
        public static string GetNextStyleName(StyleCollection styles)
        {
            int index = 1;
            while (styles.GetValueOrNull("Style" + index, false) != null)
            {
                index++;
            }

            return "Style" + index;
        }

        /// <summary>
        /// The address of an image or other file embedded in this library.
        /// </summary>
        public static Uri GetResourceUri(string resource)
        {
            return new Uri("/" + typeof(TelerikUtils).Assembly.GetName().Name + ";component/" + resource, UriKind.Relative);
        }
    }
}
