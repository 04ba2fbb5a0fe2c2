using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Fields
{
    /// <summary>
    /// What the caption, sequence, style reference and table-of-contents code share: number formats
    /// of the \* switch, caption separators, headings before a paragraph and the bookmark that
    /// already marks a range.
    /// </summary>
    internal static class FieldsHelperMethods
    {
        private static readonly string[] CaptionSeparators = { "-", ".", ":" };

        public static string ConvertSeparatorTypeToString(CaptionSeparatorType separatorType)
        {
            return CaptionSeparators[(int)separatorType];
        }

        public static IEnumerable<string> GetCaptionSeprators()
        {
            return CaptionSeparators;
        }

        /// <summary>The \* argument of a numbering format (Arabic, alphabetic, ALPHABETIC, roman, ROMAN, Hex, ArabicDash).</summary>
        public static string ConvertNumberingFormatToGeneralSwitchArgument(NumberingFormat format)
        {
            switch (format)
            {
                case NumberingFormat.ArabicDash: return "ArabicDash";
                case NumberingFormat.AlphabeticLower: return "alphabetic";
                case NumberingFormat.AlphabeticUpper: return "ALPHABETIC";
                case NumberingFormat.RomanLower: return "roman";
                case NumberingFormat.RomanUpper: return "ROMAN";
                case NumberingFormat.Hex: return "Hex";
                default: return "Arabic";
            }
        }

        /// <summary>A number written the way the \* argument asks (a, b ... z, aa; i, ii; - 1 -; hex).</summary>
        public static string GetNumberResultWithFormatting(int number, string generalFormatting)
        {
            switch (generalFormatting)
            {
                case "alphabetic":
                    return ToLetters(number).ToLowerInvariant();
                case "ALPHABETIC":
                    return ToLetters(number);
                case "roman":
                    return MathUtilities.IntegerToRomanString(number).ToLowerInvariant();
                case "ROMAN":
                    return MathUtilities.IntegerToRomanString(number).ToUpperInvariant();
                case "Hex":
                    return number.ToString("X");
                case "ArabicDash":
                    return "- " + number + " -";
                default:
                    return number.ToString(System.Globalization.CultureInfo.InvariantCulture);
            }
        }

        /// <summary>Letter numbering as Word writes it: 27 is AA, 28 BB.</summary>
        private static string ToLetters(int number)
        {
            if (number <= 0)
            {
                return number.ToString(System.Globalization.CultureInfo.InvariantCulture);
            }

            char letter = (char)('A' + (number - 1) % 26);
            return new string(letter, (number - 1) / 26 + 1);
        }

        public static bool IsHeadingStyleName(string styleName)
        {
            return styleName != null && System.Text.RegularExpressions.Regex.IsMatch(styleName, "^Heading[1-9]$");
        }

        /// <summary>The closest paragraph before the given one (or the given one, when includeCurrent) with the style.</summary>
        public static Paragraph GetPreviousParagraphWithStyle(string styleName, RadDocument document, Paragraph paragraph, bool includeCurrent)
        {
            if (document == null || paragraph == null || styleName == null)
            {
                return null;
            }

            Paragraph found = null;
            foreach (Paragraph current in document.EnumerateChildrenOfType<Paragraph>())
            {
                if (current == paragraph)
                {
                    if (includeCurrent && current.StyleName == styleName)
                    {
                        found = current;
                    }

                    return found;
                }

                if (current.StyleName == styleName)
                {
                    found = current;
                }
            }

            return null;
        }

        /// <summary>
        /// The start of the closest heading of the level (Heading1 .. Heading{level}: a higher heading also
        /// starts a new chapter) before the paragraph; null when no level is given or there is none.
        /// </summary>
        public static DocumentPosition GetStartPositionOfPreviousHeading(int? headingLevel, RadDocument document, Paragraph paragraph, bool includeCurrent)
        {
            if (headingLevel == null || document == null || paragraph == null)
            {
                return null;
            }

            Paragraph found = null;
            foreach (Paragraph current in document.EnumerateChildrenOfType<Paragraph>())
            {
                bool isHeading = IsHeadingStyleName(current.StyleName) && int.Parse(current.StyleName.Substring("Heading".Length)) <= headingLevel.Value;
                if (current == paragraph)
                {
                    if (includeCurrent && isHeading)
                    {
                        found = current;
                    }

                    break;
                }

                if (isHeading)
                {
                    found = current;
                }
            }

            if (found == null)
            {
                return null;
            }

            DocumentPosition position = new DocumentPosition(document);
            position.MoveToStartOfDocumentElement(found);
            return position;
        }

        /// <summary>
        /// A bookmark that already spans exactly the range; with onlyHidden (the default) only hidden
        /// bookmarks (names starting with "_", as made for references) count.
        /// </summary>
        public static bool TryFindAppropriateBookmark(DocumentPosition start, DocumentPosition end, out string bookmarkName, bool onlyHidden = true)
        {
            bookmarkName = null;
            RadDocument document = start.DocumentBox.AssociatedDocument;
            foreach (BookmarkRangeStart bookmark in document.EnumerateChildrenOfType<BookmarkRangeStart>())
            {
                if (bookmark.End == null || (onlyHidden && (bookmark.Name == null || !bookmark.Name.StartsWith("_"))))
                {
                    continue;
                }

                DocumentPosition bookmarkStart = new DocumentPosition(document);
                bookmarkStart.MoveToStartOfDocumentElement(bookmark);
                DocumentPosition bookmarkEnd = new DocumentPosition(document);
                bookmarkEnd.MoveToEndOfDocumentElement(bookmark.End);
                if (bookmarkStart == start && bookmarkEnd == end)
                {
                    bookmarkName = bookmark.Name;
                    return true;
                }
            }

            return false;
        }
    }
}
