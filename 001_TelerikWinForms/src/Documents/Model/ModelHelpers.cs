/*
 * Small, separate model helpers: a default UI priority for styles, page sizes for paper types, a
 * date converter that round-trips through universal time in invariant text, the default East Asian
 * line breaking character sets, and two list classes for the older list format. Page sizes come
 * from the paper type's enum name when it splits into an ISO series and a number. Any other paper
 * type uses a fixed table in inches, with US Letter as the fallback. The line breaking rules pick
 * a character set by language, rule type and strictness, and wrap it in a LineBreakingRule.
 */
using System;
using System.ComponentModel;
using System.Globalization;
using System.Linq;
using Telerik.WinForms.Documents.Lists;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>The UI priority a style has until one is given (the style definition's default).</summary>
    internal static class UIPriorityHelper
    {
        public const int DefaultUIPriority = 10000;
    }

    /// <summary>Page sizes of the paper types, in DIP (1/96 inch), portrait.</summary>
    public static class PaperTypeConverter
    {
        public static Telerik.WinControls.RichTextEditor.UI.Size ToSize(this PaperTypes paperType)
        {
            // The enum's own name is what the ISO check parses, so a member such as A4 is sized
            // from the series and number in its name rather than from a table entry.
            string name = paperType.ToString();
            double widthMm, heightMm;
            // ISO names are tried first; only names that do not split into a known series and a
            // number reach the inch table below.
            if (TryGetIsoSize(name, out widthMm, out heightMm))
            {
                return new Telerik.WinControls.RichTextEditor.UI.Size(Unit.MmToDip(widthMm), Unit.MmToDip(heightMm));
            }

            double widthInch, heightInch;
            switch (paperType)
            {
                case PaperTypes.Legal: widthInch = 8.5; heightInch = 14; break;
                case PaperTypes.Executive: widthInch = 7.25; heightInch = 10.5; break;
                case PaperTypes.GovernmentLetter: widthInch = 8; heightInch = 10.5; break;
                case PaperTypes.Ledger: widthInch = 17; heightInch = 11; break;
                case PaperTypes.Tabloid: widthInch = 11; heightInch = 17; break;
                case PaperTypes.Quarto: widthInch = 8; heightInch = 10; break;
                case PaperTypes.Foolscap: widthInch = 13.5; heightInch = 17; break;
                case PaperTypes.Post: widthInch = 15.5; heightInch = 19.5; break;
                case PaperTypes.Crown: widthInch = 15; heightInch = 20; break;
                case PaperTypes.LargePost: widthInch = 16.5; heightInch = 21; break;
                case PaperTypes.Demy: widthInch = 17.5; heightInch = 22.5; break;
                case PaperTypes.Medium: widthInch = 18; heightInch = 23; break;
                case PaperTypes.Royal: widthInch = 20; heightInch = 25; break;
                case PaperTypes.Elephant: widthInch = 23; heightInch = 28; break;
                case PaperTypes.DoubleDemy: widthInch = 22.5; heightInch = 35; break;
                case PaperTypes.QuadDemy: widthInch = 35; heightInch = 45; break;
                case PaperTypes.STMT:
                case PaperTypes.Statement: widthInch = 5.5; heightInch = 8.5; break;
                case PaperTypes.Folio: widthInch = 8.5; heightInch = 13; break;
                case PaperTypes.Size10x14: widthInch = 10; heightInch = 14; break;
                // Letter, and any paper type that is neither ISO-named nor listed above, gets 8.5
                // x 11 inches.
                default: widthInch = 8.5; heightInch = 11; break;
            }

            return new Telerik.WinControls.RichTextEditor.UI.Size(Unit.InchToDip(widthInch), Unit.InchToDip(heightInch));
        }

        /// <summary>ISO 216 sizes: A0 is 841 x 1189 mm, B0 1000 x 1414 mm, RA0 860 x 1220 mm; each next size halves the longer side.</summary>
        private static bool TryGetIsoSize(string name, out double width, out double height)
        {
            width = height = 0;
            // The leading letters form the series: "RA3" gives "RA" and "3", while "Size10x14"
            // gives "Size" and "10x14", which does not parse, so that type falls back to the inch
            // table.
            string series = new string(name.TakeWhile(char.IsLetter).ToArray());
            int number;
            // A name made only of letters leaves an empty remainder, which TryParse rejects, so
            // names such as Letter or STMT return false here.
            if (!int.TryParse(name.Substring(series.Length), out number))
            {
                return false;
            }

            // Series other than A, B and RA are rejected even when a number follows.
            switch (series)
            {
                case "A": width = 841; height = 1189; break;
                case "B": width = 1000; height = 1414; break;
                case "RA": width = 860; height = 1220; break;
                default: return false;
            }

            // Each step folds the sheet: the floored half of the longer side becomes the new
            // shorter side, and the old shorter side becomes the longer one. For A4, starting from
            // 841 x 1189: 594 x 841, then 420 x 594, then 297 x 420, then 210 x 297. Number 0
            // keeps the starting size.
            for (int i = 0; i < number; i++)
            {
                // Flooring keeps whole millimetres: B2 is 500 x 707, so B3 becomes 353 x 500
                // rather than 353.5 x 500.
                double half = Math.Floor(height / 2);
                height = width;
                width = half;
            }

            return true;
        }
    }

    /// <summary>Writes dates as universal time in a fixed invariant form and reads them back.</summary>
    public class UniversalDateTimeConverter : TypeConverter
    {
        /// <summary>
        /// In a custom format string, T and Z are not specifiers and are written as literal
        /// characters. The text therefore always ends in Z and has no fractional seconds, so
        /// fractions are lost on a round trip.
        /// </summary>
        public const string DATETIME_FORMAT = "yyyy-MM-ddTHH:mm:ssZ";

        public override bool CanConvertFrom(ITypeDescriptorContext context, Type sourceType)
        {
            // Only strings are read directly; other source types follow the base converter's
            // rules.
            return sourceType == typeof(string) || base.CanConvertFrom(context, sourceType);
        }

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destinationType)
        {
            return destinationType == typeof(string) || base.CanConvertTo(context, destinationType);
        }

        public override object ConvertFrom(ITypeDescriptorContext context, CultureInfo culture, object value)
        {
            string text = value as string;
            if (text != null)
            {
                // AssumeUniversal makes text without a zone count as UTC, and AdjustToUniversal
                // returns the result as UTC instead of local time, so the text this converter
                // writes reads back as the same instant. Text that does not parse throws
                // FormatException.
                return DateTime.Parse(text, CultureInfo.InvariantCulture, DateTimeStyles.AdjustToUniversal | DateTimeStyles.AssumeUniversal);
            }

            return base.ConvertFrom(context, culture, value);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destinationType)
        {
            if (destinationType == typeof(string) && value is DateTime)
            {
                // ToUniversalTime treats a Local or Unspecified value as local time and shifts it;
                // a value already of kind Utc is written as it is.
                return ((DateTime)value).ToUniversalTime().ToString(DATETIME_FORMAT, CultureInfo.InvariantCulture);
            }

            return base.ConvertTo(context, culture, value, destinationType);
        }
    }

    /// <summary>
    /// The East Asian line breaking rules Word uses by default: characters a line may not start
    /// with, characters it may not end with (the strict rules add the small kana and the long
    /// vowel mark), and the punctuation that may hang past the line's end.
    /// </summary>
    internal static class DefaultLineBreakingRules
    {
        private const string JapaneseNoBreakBefore = "!%),.:;?]}¢°’”‰′″℃、。々〉》」』】〕゛゜ゝゞ・ヽヾ！％），．：；？］｝｡｣､･ﾞﾟ￠";
        private const string JapaneseStrictNoBreakBefore = "ぁぃぅぇぉっゃゅょゎゕゖァィゥェォッャュョヮヵヶㇰㇱㇲㇳㇴㇵㇶㇷㇸㇹㇺㇻㇼㇽㇾㇿー";
        private const string JapaneseNoBreakAfter = "$([\\{£¥‘“〈《「『【〔＄（［｛｢￡￥";
        private const string ChineseSimplifiedNoBreakBefore = "!%),.:;?]}¢°·ˇˉ―‖’”…‰′″›℃∶、。〃〉》」』】〕〗〞︶︺︾﹀﹄﹚﹜﹞！＂％＇），．：；？］｝～￠";
        private const string ChineseSimplifiedNoBreakAfter = "$(£¥·‘“〈《「『【〔〖〝﹙﹛﹝＄（．［｛￡￥";
        private const string ChineseTraditionalNoBreakBefore = "!),.:;?]}¢·–—’”•‥…‧′﹏︰︱︲︳︴︶︸︺︼︾﹀﹂﹄﹐﹑﹒﹓﹔﹕﹖﹗﹚﹜﹞！），．：；？｜｝､、。〉》」』】〕〞";
        private const string ChineseTraditionalNoBreakAfter = "([{£¥‘“‵〈《「『【〔〝︵︷︹︻︽︿﹁﹃﹙﹛﹝（｛";
        private const string KoreanNoBreakBefore = "!%),.:;?]}¢°’”′″℃〉》」』】〕！％），．：；？］｝￠";
        private const string KoreanNoBreakAfter = "$([\\{£¥‘“〈《「『【〔＄（［｛￡￥￦";
        /// <summary>
        /// The overflow set is the same for every language except None, which gets no characters.
        /// </summary>
        private const string Overflow = "、。，．";

        public static LineBreakingRule GetLineBreakingRule(LineBreakingRuleLanguage language, LineBreakingRuleType type, bool isStrict)
        {
            // A language not handled in the switch below keeps this empty string, giving a rule
            // with no characters.
            string characters = string.Empty;
            if (type == LineBreakingRuleType.OverflowRule)
            {
                characters = language == LineBreakingRuleLanguage.None ? string.Empty : Overflow;
            }
            else
            {
                // Any rule type other than OverflowRule and NoLineBreaksBefore takes the
                // no-break-after set.
                bool before = type == LineBreakingRuleType.NoLineBreaksBefore;
                switch (language)
                {
                    case LineBreakingRuleLanguage.Japanese:
                        // Strictness matters only for Japanese no-break-before, where the strict
                        // characters are appended to the basic ones; the after sets and the other
                        // languages ignore isStrict.
                        characters = before ? JapaneseNoBreakBefore + (isStrict ? JapaneseStrictNoBreakBefore : string.Empty) : JapaneseNoBreakAfter;
                        break;
                    case LineBreakingRuleLanguage.ChineseSimplified:
                        characters = before ? ChineseSimplifiedNoBreakBefore : ChineseSimplifiedNoBreakAfter;
                        break;
                    case LineBreakingRuleLanguage.ChineseTraditional:
                        characters = before ? ChineseTraditionalNoBreakBefore : ChineseTraditionalNoBreakAfter;
                        break;
                    case LineBreakingRuleLanguage.Korean:
                        characters = before ? KoreanNoBreakBefore : KoreanNoBreakAfter;
                        break;
                }
            }

            // ToCharArray gives one entry per UTF-16 character; an empty string gives an empty
            // array.
            return new LineBreakingRule(language, characters.ToCharArray());
        }
    }

    /// <summary>A bulleted list of the old list format: every level shows the given symbol.</summary>
    internal class BulletedList : DocumentList
    {
        public BulletedList(string symbol, RadDocument document)
            : base(CreateStyle(symbol), document)
        {
        }

        /// <summary>
        /// '\0' stands for no symbol: it maps to null, which leaves the default bulleted style's
        /// level texts as they are.
        /// </summary>
        public BulletedList(char symbol, RadDocument document)
            : this(symbol == '\0' ? null : symbol.ToString(), document)
        {
        }

        private static ListStyle CreateStyle(string symbol)
        {
            // The style starts from the default bulleted one; a given symbol then replaces the
            // text of every level.
            ListStyle style = new ListStyle(DefaultListStyles.Bulleted);
            if (!string.IsNullOrEmpty(symbol))
            {
                foreach (ListLevelStyle level in style.Levels)
                {
                    // Every level gets the same symbol, so nesting does not change the bullet that
                    // is shown.
                    level.LevelText = symbol;
                }
            }

            return style;
        }
    }

    /// <summary>A numbered list of the old list format.</summary>
    internal class NumberedList : DocumentList
    {
        /// <summary>
        /// Uses the default numbered style with no changes.
        /// </summary>
        public NumberedList(RadDocument document)
            : base(new ListStyle(DefaultListStyles.Numbered), document)
        {
        }
    }
}
