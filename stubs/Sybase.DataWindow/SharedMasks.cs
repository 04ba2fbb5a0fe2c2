// Stands in for DataWindow .NET (Sybase.DataWindow.Shared): display formats / edit masks applied to values.
using System;
using System.Globalization;
using System.Text;

namespace Sybase.DataWindow.Shared
{
    public enum MaskDataType { StringMask = 0, NumericMask = 1, DecimalMask = 2, DateMask = 3, DateTimeMask = 4, TimeMask = 5 }

    /// <summary>A parsed display format (e.g. "#,##0.00", "dd/mm/yyyy hh:mm", "@@@-@@@", "!") for one data type.</summary>
    public class MaskBase
    {
        private readonly MaskDataType _type;
        private readonly string _mask;
        private readonly CultureInfo _culture;

        protected MaskBase(MaskDataType type, string mask, CultureInfo culture)
        {
            _type = type;
            _mask = mask ?? "";
            _culture = culture ?? CultureInfo.CurrentCulture;
        }

        public string Mask => _mask;
        public MaskDataType DataType => _type;

        public static MaskBase ParseMask(MaskDataType type, string mask, CultureInfo culture, bool editMask)
        {
            return new MaskBase(type, mask, culture);
        }

        /// <summary>Replaces the value by its text in this format.</summary>
        public void ParseData(ref object value)
        {
            value = Format(value);
        }

        public string Format(object value)
        {
            // A null value always gives empty text here; PowerBuilder display formats can carry a
            // fourth section for null (positive;negative;zero;null), whose text this stub never
            // shows.
            if (value == null || value is DBNull) return "";
            string mask = _mask.Trim();
            if (mask == "" || mask.Equals("[general]", StringComparison.OrdinalIgnoreCase))
                return value is IFormattable f && !(value is DateTime) ? f.ToString(null, _culture) : Convert.ToString(value, _culture);
            switch (_type)
            {
                case MaskDataType.NumericMask:
                case MaskDataType.DecimalMask:
                    {
                        if (!double.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, out double d)
                            && !double.TryParse(Convert.ToString(value, _culture), NumberStyles.Any, _culture, out d))
                            return Convert.ToString(value, _culture);
                        if (mask.Equals("[currency]", StringComparison.OrdinalIgnoreCase)) return d.ToString("C", _culture);
                        // Only [red] and [RED] are removed here; PowerBuilder display formats also
                        // take other color keywords such as [BLUE] or [GREEN], which this stub
                        // leaves in the format handed to .NET.
                        return d.ToString(mask.Replace("[red]", "").Replace("[RED]", ""), _culture);
                    }
                case MaskDataType.DateMask:
                case MaskDataType.DateTimeMask:
                case MaskDataType.TimeMask:
                    {
                        DateTime dt;
                        if (value is DateTime v) dt = v;
                        else if (!DateTime.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), CultureInfo.InvariantCulture, DateTimeStyles.None, out dt)
                                 && !DateTime.TryParse(Convert.ToString(value, _culture), _culture, DateTimeStyles.None, out dt))
                            return Convert.ToString(value, _culture);
                        if (mask.Equals("[shortdate]", StringComparison.OrdinalIgnoreCase)) return dt.ToString("d", _culture);
                        if (mask.Equals("[longdate]", StringComparison.OrdinalIgnoreCase)) return dt.ToString("D", _culture);
                        if (mask.Equals("[time]", StringComparison.OrdinalIgnoreCase)) return dt.ToString("T", _culture);
                        return dt.ToString(DateFormat(mask), _culture);
                    }
                default:
                    return StringFormat(Convert.ToString(value, _culture), mask);
            }
        }

        /// <summary>DataWindow date format to .NET: mm after h is minutes, else month; am/pm; dddd; yyyy.</summary>
        private static string DateFormat(string mask)
        {
            var sb = new StringBuilder();
            bool afterHour = false;
            for (int i = 0; i < mask.Length; i++)
            {
                char c = mask[i];
                int run = 1;
                while (i + run < mask.Length && char.ToLowerInvariant(mask[i + run]) == char.ToLowerInvariant(c)) run++;
                string token = mask.Substring(i, run);
                switch (char.ToLowerInvariant(c))
                {
                    case 'h': sb.Append(token.ToUpperInvariant().Replace('h', 'H')); afterHour = true; break;
                    case 'm': sb.Append(afterHour ? new string('m', run) : new string('M', run)); break;
                    case 'n': sb.Append(new string('m', run)); break;
                    case 'd': sb.Append(new string('d', run)); afterHour = false; break;
                    case 'y': sb.Append(new string('y', run)); afterHour = false; break;
                    case 's': sb.Append(new string('s', run)); break;
                    case 'f': sb.Append(new string('f', run)); break;
                    case 'a':
                        // Only am/pm becomes a .NET designator; PowerBuilder time formats also
                        // take a/p and A/P, which this stub writes out as quoted literal text.
                        if (mask.Length >= i + 5 && mask.Substring(i, 5).Equals("am/pm", StringComparison.OrdinalIgnoreCase))
                        {
                            sb.Append("tt"); i += 4; run = 1;
                            for (int k = 0; k < sb.Length; k++) if (sb[k] == 'H') sb[k] = 'h';
                        }
                        else sb.Append('\'').Append(token).Append('\'');
                        break;
                    default:
                        if (char.IsLetter(c)) sb.Append('\'').Append(token).Append('\'');
                        else if (c == '/' || c == ':' || c == '\\' || c == '%' || c == '"') sb.Append('\\').Append(token[0]).Append(token.Substring(1));
                        else sb.Append(token);
                        break;
                }
                i += run - 1;
            }
            return sb.ToString();
        }

        /// <summary>@ takes the next character, ! upper-cases the whole text, ^ lower-cases it; others are literal.</summary>
        private static string StringFormat(string value, string mask)
        {
            if (mask == "!") return value.ToUpperInvariant();
            if (mask == "^") return value.ToLowerInvariant();
            if (mask.IndexOf('@') < 0) return value;
            var sb = new StringBuilder();
            int next = 0;
            foreach (char m in mask)
            {
                if (m == '@') { if (next < value.Length) sb.Append(value[next++]); }
                else sb.Append(m);
            }
            return sb.ToString();
        }
    }
}
