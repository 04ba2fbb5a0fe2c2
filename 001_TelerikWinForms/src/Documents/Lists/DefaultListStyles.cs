/*
 * Builds the predefined list styles once, in the static constructor, and registers them by name in
 * RegisteredStyles. Every style gets ListStyle.ListLevels levels that start at 1, each indented 48
 * plus 24 per level, so level 2 is at 96. Bullet and numbering formats cycle through three-entry
 * tables by level modulo three. The public Create methods return new styles that are not marked
 * IsDefault, while the stored instances are marked.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Lists
{
    /// <summary>
    /// Implements the predefined list styles that are available by default:
    /// None, Bulleted, Numbered, NumberedParenthesis, and NumberedHierarchical.
    /// </summary>
    public static class DefaultListStyles
    {
        /// <summary>
        /// Declared before BulletedListLevels because static field initializers run in textual
        /// order; the table copies this value when the type initializes, so assigning the field
        /// later does not change the table.
        /// </summary>
        internal static string FirstLevelBulletSymbol = char.ConvertFromUtf32(0xF0B7);

        /// <summary>
        /// Each level takes entry i % 3, so levels 0, 3 and 6 share the first symbol and font.
        /// </summary>
        private static readonly Tuple<string, FontFamily>[] BulletedListLevels = new Tuple<string, FontFamily>[] 
            { 
                new Tuple<string, FontFamily>(FirstLevelBulletSymbol, new FontFamily("Symbol")), 
                new Tuple<string, FontFamily>("o", new FontFamily("Courier New")),
                new Tuple<string, FontFamily>(char.ConvertFromUtf32(0xF0A7), new FontFamily("Wingdings")) 
            };

        /// <summary>
        /// Level i takes format i % 3: level 0 is Decimal, 1 LowerLetter, 2 LowerRoman, and 3
        /// starts again at Decimal.
        /// </summary>
        private static readonly ListNumberingFormat[] NumberedListLevels = new ListNumberingFormat[]
            {
                ListNumberingFormat.Decimal,
                ListNumberingFormat.LowerLetter,
                ListNumberingFormat.LowerRoman
            };

        /// <summary>
        /// Gets the list style classified as 'none'.
        /// </summary>
        public static ListStyle None { get; private set; }

        /// <summary>
        /// Gets the list style classified as 'bulleted'.
        /// </summary>
        public static ListStyle Bulleted { get; private set; }

        /// <summary>
        /// Gets the list style classified as 'numbered'.
        /// </summary>
        public static ListStyle Numbered { get; private set; }

        /// <summary>
        /// Gets the list style classified as 'numbered parenthesis'.
        /// </summary>
        public static ListStyle NumberedParenthesis { get; private set; }

        /// <summary>
        /// Gets the list style classified as 'numbered hierarchical'.
        /// </summary>
        public static ListStyle NumberedHierarchical { get; private set; }

        /// <summary>
        /// Gets all list styles that are registered in the library.
        /// </summary>
        public static Dictionary<string, ListStyle> RegisteredStyles { get; private set; }

        /// <summary>
        /// The styles are built before they are added, so the dictionary holds the finished
        /// instances; Add throws if a key is repeated.
        /// </summary>
        static DefaultListStyles()
        {
            CreateBulletedListStyle();
            CreateNumberedListStyle();
            CreateNumberedParenthesisStyle();
            CreateNumberedHierarchical();

            RegisteredStyles = new Dictionary<string, ListStyle>();
            RegisteredStyles.Add("None", None);
            RegisteredStyles.Add("Bulleted", Bulleted);
            RegisteredStyles.Add("Numbered", Numbered);
            RegisteredStyles.Add("NumberedParenthesis", NumberedParenthesis);
            RegisteredStyles.Add("NumberedHierarchical", NumberedHierarchical);
        }

        private static void CreateNumberedListStyle()
        {
            Numbered = CreateDefaultNumberedListStyle();            
            // Only the stored instance is marked as default, not what
            // CreateDefaultNumberedListStyle returns to other callers.
            Numbered.IsDefault = true;
        }

        public static ListStyle CreateDefaultNumberedListStyle()
        {
            ListStyle style = new ListStyle();
            for (int i = 0; i < ListStyle.ListLevels; i++)
            {
                style.Levels.Add(new ListLevelStyle()
                    {
                        StartingIndex = 1,
                        NumberingFormat = NumberedListLevels[i % NumberedListLevels.Length],
                        LevelText = "{" + i + "}.",
                        Indent = 48 + i * 24
                    });
            }
            return style;
        }

        /// <summary>
        /// Same numbering as Numbered but with a ")" suffix, for example "{1})" at level 1; it has
        /// no public Create method.
        /// </summary>
        private static void CreateNumberedParenthesisStyle()
        {
            NumberedParenthesis = new ListStyle();
            NumberedParenthesis.IsDefault = true;
            for (int i = 0; i < ListStyle.ListLevels; i++)
            {
                NumberedParenthesis.Levels.Add(new ListLevelStyle()
                {
                    StartingIndex = 1,
                    NumberingFormat = NumberedListLevels[i % NumberedListLevels.Length],
                    LevelText = "{" + i + "})",
                    Indent = 48 + i * 24
                });
            }
        }

        private static void CreateNumberedHierarchical()
        {
            NumberedHierarchical = new ListStyle();
            NumberedHierarchical.IsDefault = true;
            for (int listLevel = 0; listLevel < ListStyle.ListLevels; listLevel++)
            {
                StringBuilder levelText = new StringBuilder();
                // Level n joins placeholders 0 through n, so level 2 gets "{0}.{1}.{2}.", and
                // every level uses Decimal.
                for (int i = 0; i < listLevel + 1; i++)
                {
                    levelText.Append("{" + i + "}.");
                }
                NumberedHierarchical.Levels.Add(new ListLevelStyle()
                {
                    StartingIndex = 1,
                    NumberingFormat = ListNumberingFormat.Decimal,
                    LevelText = levelText.ToString(),
                    Indent = 48 + listLevel * 24
                });
            }
        }

        private static void CreateBulletedListStyle()
        {
            Bulleted = CreateDefaultBulletedListStyle();
            Bulleted.IsDefault = true;
        }

        public static ListStyle CreateDefaultBulletedListStyle()
        {
            ListStyle style = new ListStyle();
            for (int i = 0; i < ListStyle.ListLevels; i++)
            {
                // Each bullet level takes its text and font from the cycled table and uses normal
                // weight.
                Tuple<string, FontFamily> bulletStyle = BulletedListLevels[i % BulletedListLevels.Length];
                style.Levels.Add(new ListLevelStyle()
                {
                    StartingIndex = 1,
                    NumberingFormat = ListNumberingFormat.Bullet,
                    LevelText = bulletStyle.Item1,
                    FontFamily = bulletStyle.Item2,
                    FontWeight = FontWeights.Normal,
                    Indent = 48 + i * 24
                });
            }

            return style;
        }
    }
}
