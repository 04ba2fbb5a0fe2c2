/*
 * Turns a list paragraph's numbering into its display text by expanding the level's LevelText
 * pattern, in which {0} to {9} stand for the item's index at each list level.
 * GetListItemStringInternal looks up the list and level style, then handles bullet levels
 * directly. For numbered levels it escapes stray braces so String.Format reads them literally, and
 * it can cut the pattern down to the number part. It mirrors the text for right-to-left paragraphs
 * and finally formats the per-level indices that TransformToText produces. GetBulletString
 * converts a single number without any pattern.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.Lists
{
    public class ListItemStringFormatter
    {
        /// <summary>
        /// Nine empty arguments for String.Format, so that placeholders in a bullet's LevelText are
        /// replaced by nothing.
        /// </summary>
        private static readonly object[] EmptyStringValues = Enumerable.Repeat(String.Empty, 9).ToArray();

        /// <summary>
        /// Public entry point; the Mac bullet substitution is always off on this path.
        /// </summary>
        public static string GetListItemString(Paragraph paragraph, bool getNumberOnly)
        {
            return ListItemStringFormatter.GetListItemStringInternal(paragraph, getNumberOnly, false);
        }

        /// <summary>
        /// Returns null for paragraphs outside a list. With getNumberOnly set, text around the
        /// first and last placeholders is dropped. For example, "({0}.{1})" becomes "{0}.{1}".
        /// </summary>
        private static string GetListItemStringInternal(Paragraph paragraph, bool getNumberOnly, bool macOSXSaveBulletSymbols)
        {
            if (!paragraph.IsInList)
            {
                return null;
            }

            RadDocument rootDocument = paragraph.GetRootDocument();
            DocumentList list = rootDocument.ListManager.GetDocumentListById(paragraph.ListId);
            ListLevelStyle listLevelStyle = list.ActualStyle.Levels[paragraph.ListLevel];
            ListStyle listStyle = list.ActualStyle;
            // One index per level from the top down to this paragraph's level; element n fills
            // placeholder {n}.
            int[] listItemIndices = list.GetListItemIndexOnAllLevels(paragraph);
            string itemString;

            if (listLevelStyle.NumberingFormat == ListNumberingFormat.Bullet)
            {
                // Only when the caller asks for it, on Mac OS X, and when the level uses the
                // Symbol font, is a plain bullet character returned in place of the level text.
                if (macOSXSaveBulletSymbols && Environment.OSVersion.Platform == PlatformID.MacOSX && listLevelStyle.FontFamily.Source == "Symbol")
                {
                    return "•";
                }

                itemString = listLevelStyle.LevelText;
                // Only a pattern holding a brace is formatted, so a plain bullet glyph is returned
                // as it is.
                if (itemString.Contains("{"))
                {
                    itemString = String.Format(itemString, ListItemStringFormatter.EmptyStringValues);
                }
                return itemString;
            }

            // Escaping must come before String.Format, which would throw FormatException on a lone
            // brace such as "}".
            string levelText = ListItemStringFormatter.EscapeLevelText(listLevelStyle.LevelText);

            if (getNumberOnly)
            {
                int start, end;
                // Runs on the escaped text, so doubled literal braces are not taken for a
                // placeholder.
                ListItemStringFormatter.GetNumberOnlyStartEnd(levelText, out start, out end);
                levelText = levelText.Substring(start, end-start+1);
            }

            // Mirrors bracket-like characters, then moves a trailing punctuation mark to the
            // front. For example, "{0})" mirrors to "{0}(" and then becomes "({0}". The mirroring
            // runs before the move so the moved character is already flipped.
            if (paragraph.FlowDirection == Telerik.WinControls.RichTextEditor.UI.FlowDirection.RightToLeft)
            {
                var characters = levelText.ToCharArray();

                for (int i = 0; i < characters.Length; i++)
                {
                    characters[i] = ListItemStringFormatter.GetMirrorCharacter(characters[i]);
                }

                levelText = new String(characters);

                char last = levelText.Last();

                // A trailing brace is left in place so that a placeholder is not split.
                if (char.IsLetterOrDigit(last) == false && last != '{' && last != '}')
                {
                    levelText = last + levelText.Substring(0, levelText.Length - 1);
                }
            }

            object[] outputValues = ListItemStringFormatter.TransformToText(listItemIndices, listStyle);
            // Example: the pattern "{0}.{1}." with decimal indices [2, 3] gives "2.3.".
            return String.Format(levelText, outputValues);
        }

        /// <summary>
        /// Finds the '{' of the first closed numeric placeholder and the '}' of the last one. For
        /// "({0}.{1})" that gives start 1 and end 7. A '{' opens a candidate, and any non-digit
        /// before '}' cancels it.
        /// </summary>
        private static void GetNumberOnlyStartEnd(string text, out int start, out int end)
        {
            int? tmpStart = null;
            int? tmpEnd = null;
            KeyValuePair<int, char> currentFormattingCharacter = new KeyValuePair<int, char>();
            bool isWaitingForClosing = false;

            for (int i = 0; i < text.Length; i++)
            {
                if (text[i] == '{')
                {
                    currentFormattingCharacter = new KeyValuePair<int, char>(i, '{');
                    isWaitingForClosing = true;
                    continue;
                }

                if (text[i] == '}' && isWaitingForClosing)
                {
                    if (!tmpStart.HasValue)
                    {
                        tmpStart = currentFormattingCharacter.Key;
                    }
                    tmpEnd = i;
                    isWaitingForClosing = false;
                    continue;
                }

                if (isWaitingForClosing && !Char.IsNumber(text[i]))
                {
                    isWaitingForClosing = false;
                    continue;
                }
            }

            // If no placeholder was found, reading Value throws InvalidOperationException.
            start = tmpStart.Value;
            end = tmpEnd.Value;
        }

        /// <summary>
        /// Doubles every brace that is not part of a {0} to {9} placeholder. Each such brace's
        /// position goes on a stack, and a duplicate is inserted there afterwards. For example,
        /// "{a}." records '{' at 0 and '}' at 2 and becomes "{{a}}.", while "{0}." is unchanged.
        /// </summary>
        private static string EscapeLevelText(string levelText)
        {
            Stack<KeyValuePair<int, char>> formattingCharacterStack = new Stack<KeyValuePair<int, char>>();
            bool isInsideFormattingSpecifier = false;
            string formattingSpecifier = String.Empty;
            int index;

            for (int i = 0; i < levelText.Length; i++)
            {
                if (levelText[i] == '{')
                {
                    formattingCharacterStack.Push(new KeyValuePair<int, char>(i, '{'));
                    isInsideFormattingSpecifier = true;
                    continue;
                }

                if (levelText[i] == '}' && isInsideFormattingSpecifier)
                {
                    // A closing brace whose contents do not parse as 0 to 9 is kept as literal.
                    // The opening brace stays on the stack to be doubled as well.
                    if (!int.TryParse(formattingSpecifier, out index) || index < 0 || index > 9)
                    {
                        formattingCharacterStack.Push(new KeyValuePair<int, char>(i, '}'));
                        continue;
                    }
                    formattingCharacterStack.Pop();
                    isInsideFormattingSpecifier = false;
                    formattingSpecifier = String.Empty;
                    continue;
                }

                if (levelText[i] == '}')
                {
                    formattingCharacterStack.Push(new KeyValuePair<int, char>(i, '}'));
                    continue;
                }

                if (isInsideFormattingSpecifier)
                {
                    formattingSpecifier += levelText[i];
                }
            }

            StringBuilder levelTextBuilder = new StringBuilder(levelText);
            // Positions were pushed in increasing order, so popping inserts from the highest index
            // down, and earlier positions stay valid.
            while (formattingCharacterStack.Count > 0)
            {
                KeyValuePair<int, char> value = formattingCharacterStack.Pop();
                levelTextBuilder.Insert(value.Key, new char[]{value.Value});
            }

            return levelTextBuilder.ToString();
        }

        /// <summary>
        /// Builds one format argument per level, using that level's own numbering format, so a
        /// parent level can render as a letter while the child renders as a number.
        /// </summary>
        private static object[] TransformToText(int[] listItemIndices, ListStyle listStyle)
        {
            object[] outputValues = new object[listItemIndices.Length];

            for (int i = 0; i < listItemIndices.Length; i++)
            {
                // Assumes the style has at least as many levels as there are indices.
                ListLevelStyle currentLevelStyle = listStyle.Levels[i];

                switch (currentLevelStyle.NumberingFormat)
                {
                    case ListNumberingFormat.Bullet:
                        outputValues[i] = currentLevelStyle.LevelText;
                        break;
                    case ListNumberingFormat.Decimal:
                        outputValues[i] = listItemIndices[i];
                        break;
                    case ListNumberingFormat.UpperLetter:
                        // All indices are converted, but only element i is kept, which is the same
                        // as converting listItemIndices[i].
                        outputValues[i] = listItemIndices
                            .Select(j => (object)TelerikUtils.IntegerToLetterString(j).ToUpper())
                            .ToArray()[i];
                        break;
                    case ListNumberingFormat.LowerLetter:
                        outputValues[i] = listItemIndices
                            .Select(j => (object)TelerikUtils.IntegerToLetterString(j))
                            .ToArray()[i];
                        break;
                    case ListNumberingFormat.UpperRoman:
                        outputValues[i] = listItemIndices
                            .Select(j => (object)MathUtilities.IntegerToRomanString(j).ToUpper())
                            .ToArray()[i];
                        break;
                    case ListNumberingFormat.LowerRoman:
                        outputValues[i] = listItemIndices
                            .Select(j => (object)MathUtilities.IntegerToRomanString(j))
                            .ToArray()[i];
                        break;
                    default:
                        // Any format outside the six handled ones stops formatting with
                        // NotSupportedException.
                        throw new NotSupportedException("Unsupported numbering format!");
                }
            }

            return outputValues;
        }

        /// <summary>
        /// Swaps parentheses and slashes for their mirrored forms, and maps a comma to the
        /// character shown. All other characters come back unchanged.
        /// </summary>
        private static char GetMirrorCharacter(char c)
        {
            switch (c)
            {
                case '(': return ')';
                case ')': return '(';
                case ',': return 'و';
                case '/': return '\\';
            }

            return c;
        }

        /// <summary>
        /// Formats one number without a level pattern. A bullet level always yields the bullet
        /// character.
        /// </summary>
        internal static string GetBulletString(ListNumberingFormat listNumberingFormat, int num)
        {
            switch(listNumberingFormat)
            {
                case ListNumberingFormat.Bullet:
                    return "•";
                case ListNumberingFormat.Decimal:
                    return num.ToString();
                case ListNumberingFormat.UpperLetter:
                    return TelerikUtils.IntegerToLetterString(num).ToUpper();
                case ListNumberingFormat.LowerLetter:
                    return TelerikUtils.IntegerToLetterString(num);
                case ListNumberingFormat.UpperRoman:
                    return MathUtilities.IntegerToRomanString(num).ToUpper();
                case ListNumberingFormat.LowerRoman:
                    return MathUtilities.IntegerToRomanString(num);
            }
            // Formats not matched above fall back to decimal digits.
            return num.ToString();
        }
    }
}
