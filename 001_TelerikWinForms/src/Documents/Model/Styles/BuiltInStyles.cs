/*
 * Keeps a registry of the built-in document styles, keyed by style name, and turns registry
 * entries into StyleDefinition objects on request. The static constructor fills two collections
 * once. One is a set of names treated as default styles. The other maps each built-in name to a
 * BuiltInStyleMetaData carrying a style type, an optional table group, a primary flag, a
 * UIPriority value and a generator delegate. Public lookups check membership and then ask the
 * matching metadata for its style, while the enumeration methods walk the whole dictionary and
 * filter on metadata fields.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Static holder with no instance state. Every member reads the two collections below. The
    /// static constructor runs before the first member body executes, so those collections are
    /// always created and fully populated by then. Nothing outside the constructor's call chain
    /// adds or removes entries, so after type initialization the collections are only read.
    /// </summary>
    public static class BuiltInStyles
    {
        /// <summary>
        /// Registry from style name to metadata. It uses the default string comparer, so lookups
        /// are exact and case-sensitive: two names that differ only in letter case are distinct
        /// keys. Every name registered here is reported by IsBuiltInStyle. Any other name,
        /// including one a document defines for itself, is not.
        /// </summary>
        private static readonly Dictionary<string, BuiltInStyleMetaData> styleGenerationFunctions;
        /// <summary>
        /// Names reported by IsDefaultStyle. The set is separate from the registry, so being listed
        /// here does not make a name built-in. Both names it receives are also registered in
        /// styleGenerationFunctions, which keeps this set a subset of the registry's keys.
        /// </summary>
        private static readonly HashSet<string> namesOfDefaultStyles;

        /// <summary>
        /// Runs once, before the first use of any member. Dictionary.Add throws on a repeated key,
        /// so two registrations producing the same name make this constructor fail. Every later
        /// access to BuiltInStyles then throws TypeInitializationException instead of working with
        /// a partial registry.
        /// </summary>
        static BuiltInStyles()
        {
            // Both collections are created before either initializer runs, because both
            // initializers write into these fields and would otherwise dereference null.
            BuiltInStyles.styleGenerationFunctions = new Dictionary<string, BuiltInStyleMetaData>();
            BuiltInStyles.namesOfDefaultStyles = new HashSet<string>();

            // The default-name set is filled first. The two initializers write to different
            // collections and neither reads the other's, so their relative order does not change
            // the final contents.
            BuiltInStyles.InitializeDefaultStyles();

            // Registers every built-in style through a chain of private Add helpers. Once this
            // returns, the registry's contents are final.
            BuiltInStyles.InitializeCreationOfStyles();
        }

        /// <summary>
        /// Returns the StyleDefinition produced by the named entry. Example: the key
        /// RadDocumentDefaultStyles.NormalStyleName finds the entry registered with
        /// CreateStyleMethod = BuiltInStylesGenerator.NormalStyle, and that metadata's GetStyle
        /// result is returned unchanged. This class keeps no cache of results, so every call goes
        /// back to the metadata.
        /// </summary>
        public static StyleDefinition GetStyle(string styleName)
        {
            // Membership is checked before any lookup. The argument IsBuiltInStyle(styleName) is
            // evaluated first, so a null name makes Dictionary.ContainsKey throw
            // ArgumentNullException before the message is built. An unknown non-null name reaches
            // the guard as false, together with a message that includes the name.
            Guard.ThrowExceptionIfFalse(BuiltInStyles.IsBuiltInStyle(styleName), styleName + " is not a built in style.");

            // By now ContainsKey has found the name, and no code removes entries, so this lookup
            // reads the entry of the same key that passed the check.
            BuiltInStyleMetaData metaData = BuiltInStyles.styleGenerationFunctions.GetValueOrNull(styleName);

            // All style-specific work is delegated to the metadata, which holds the generator
            // delegate assigned at registration.
            StyleDefinition style = metaData.GetStyle();

            return style;
        }

        /// <summary>
        /// Exact-key membership test against the registry. A name that only resembles a registered
        /// one, for example by letter case, returns false. A null argument does not return false:
        /// ContainsKey throws ArgumentNullException.
        /// </summary>
        public static bool IsBuiltInStyle(string styleName)
        {
            return BuiltInStyles.styleGenerationFunctions.ContainsKey(styleName);
        }
        
        /// <summary>
        /// Collects the styles of entries flagged IsPrimary. In the registrations below, that flag
        /// is set only on the normal paragraph style, the nine heading styles, the caption style
        /// and the hyperlink character style, so a call yields twelve definitions. Every table,
        /// TOC, note, code-block and web/TOF entry is skipped.
        /// </summary>
        public static IEnumerable<StyleDefinition> GetAllPrimaryStyles() 
        {
            // The LinkedList is filled before returning and is handed out as IEnumerable, so
            // callers get a finished snapshot. Iterating the result again does not run the
            // generators again.
            LinkedList<StyleDefinition> styles = new LinkedList<StyleDefinition>();

            // Walks every registered entry. The output follows the dictionary's enumeration order,
            // which the Dictionary type does not promise to match registration order. Callers that
            // need a stable order must sort, for example by UIPriority read through
            // GetStyleMetaData using each style's Name.
            foreach (var kvp in BuiltInStyles.styleGenerationFunctions)
            {
                BuiltInStyleMetaData metaData = kvp.Value;

                // Only the flag decides; StyleType plays no part. That is why the hyperlink
                // character style comes back alongside paragraph styles.
                if (metaData.IsPrimary)
                {
                    styles.AddLast(metaData.GetStyle());
                }
            }

            // An empty list, never null, is returned if no entry were flagged.
            return styles;
        }

        /// <summary>
        /// Returns the styles of entries whose registered StyleType equals the argument. Example:
        /// StyleType.Character matches exactly three entries below, the hyperlink, footnote
        /// reference and endnote reference styles. StyleType.Table also matches the code block
        /// style, even though that entry has no table group. A type no entry uses yields an empty
        /// sequence.
        /// </summary>
        public static IEnumerable<StyleDefinition> GetAllStyles(StyleType type)
        {
            LinkedList<StyleDefinition> styles = new LinkedList<StyleDefinition>();

            foreach (var kvp in BuiltInStyles.styleGenerationFunctions)
            {
                BuiltInStyleMetaData metaData = kvp.Value;

                // Compares the declared type written at registration, not anything inside the
                // generated StyleDefinition, so the filter never depends on generator output.
                if (metaData.StyleType == type)
                {
                    styles.AddLast(metaData.GetStyle());
                }
            }

            return styles;
        }

        /// <summary>
        /// Generates one definition per registered name, with no filtering. Each call runs GetStyle
        /// on every entry, which is well over two hundred here. Callers that only need names or
        /// flags can use IsBuiltInStyle or GetStyleMetaData, which never invoke a generator.
        /// </summary>
        public static IEnumerable<StyleDefinition> GetAllStyles()
        {
            LinkedList<StyleDefinition> styles = new LinkedList<StyleDefinition>();

            foreach (var kvp in BuiltInStyles.styleGenerationFunctions)
            {
                BuiltInStyleMetaData metaData = kvp.Value;

                // A generator failure here propagates out and discards the partly filled list.
                styles.AddLast(metaData.GetStyle());
            }

            return styles;
        }

        /// <summary>
        /// Exposes the raw metadata for a name, so other code can read UIPriority, TableStyleGroup,
        /// StyleType or IsPrimary without generating a style. Unlike GetStyle, there is no guard.
        /// The dictionary indexer throws KeyNotFoundException for an unknown name and
        /// ArgumentNullException for null.
        /// </summary>
        internal static BuiltInStyleMetaData GetStyleMetaData(string styleName)
        {
            // The indexer is used deliberately rather than a lookup that could yield null, so a
            // missing name fails at this call rather than later at the caller.
            return BuiltInStyles.styleGenerationFunctions[styleName];
        }

        /// <summary>
        /// Reports whether a style bearing a built-in name differs from the built-in version of
        /// that name. StyleDefinition.GetDifference is given the built-in style and the caller's
        /// style, and any element in its result means true. An empty result means false. The style
        /// argument must not be null, because style.Name is read before any check.
        /// </summary>
        internal static bool IsModifiedBuiltInStyle(StyleDefinition style)
        {
            // Same membership guard as in GetStyle, applied to the incoming style's name so that
            // the message identifies that style.
            Guard.ThrowExceptionIfFalse(
                BuiltInStyles.IsBuiltInStyle(style.Name),
                style.Name + " is not a built in style.");

            // The reference style comes from the public GetStyle, which repeats the membership
            // check and then asks the metadata for this name's style.
            StyleDefinition defaultStyle = BuiltInStyles.GetStyle(style.Name);

            // Argument order is built-in first, caller's style second. The result is only tested
            // for being non-empty, so which side a difference comes from does not affect the
            // answer.
            if (StyleDefinition.GetDifference(defaultStyle, style).Any())
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// Membership test against namesOfDefaultStyles only. HashSet.Contains accepts null and
        /// returns false, so unlike IsBuiltInStyle this never throws for a null name.
        /// </summary>
        internal static bool IsDefaultStyle(string styleName)
        {
            // Being a default style is independent of the registry lookup. A name can be built-in
            // without being default, but both default names are also built-in.
            return BuiltInStyles.namesOfDefaultStyles.Contains(styleName);
        }

        /// <summary>
        /// Fills the default-name set with exactly the two names that also receive registry
        /// entries: the normal paragraph style and the default normal table style.
        /// </summary>
        private static void InitializeDefaultStyles()
        {
            // HashSet.Add ignores a repeated value rather than throwing, so if both constants were
            // equal the set would hold one name.
            BuiltInStyles.namesOfDefaultStyles.Add(RadDocumentDefaultStyles.NormalStyleName);
            BuiltInStyles.namesOfDefaultStyles.Add(RadDocumentDefaultStyles.DefaultNormalTableStyleName);
        }

        /// <summary>
        /// Registers the non-table styles directly and delegates the grouped families to helpers.
        /// Registration order matters only for duplicate detection: the first Add of a name
        /// succeeds and any later Add of the same name throws. StyleType is set on every entry, but
        /// TableStyleGroup is set only by the table-family helpers.
        /// </summary>
        private static void InitializeCreationOfStyles()
        {
            // Normal paragraph style. It is primary, with UIPriority 0, the lowest value
            // registered in this class, and it is one of the two default style names.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.NormalStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 0,
                    CreateStyleMethod = BuiltInStylesGenerator.NormalStyle,
                });

            // This paragraph entry is not primary, so GetAllPrimaryStyles skips it, while
            // GetAllStyles(StyleType.Paragraph) includes it. Its UIPriority of 99 is shared with
            // the hyperlink, TOF and note entries.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.NormalWebStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 99,
                    CreateStyleMethod = BuiltInStylesGenerator.NormalWebStyle,
                });

            // Heading entries are added before the table families. Their names come from an index
            // function rather than fixed constants.
            BuiltInStyles.InitializeHeadingStyles();

            // All table styles are added by this one call chain, including the default normal
            // table style that namesOfDefaultStyles lists.
            BuiltInStyles.InitializeTableStyles();

            // TOC level styles 1 to 9, also keyed through an index function.
            BuiltInStyles.InitializeTocStyles();
         
            // Adds two Character-typed reference entries and two Paragraph-typed text entries.
            BuiltInStyles.InitializeFootNotesAndEndNotes();

            // Adds one Table-typed code block entry and two Paragraph-typed line entries.
            BuiltInStyles.InitializeCodeBlockStyles();

            // Caption paragraph style: primary, UIPriority 35. It is registered after the
            // families, so a duplicate-name clash with any family entry would surface on this
            // call.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.CaptionStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 35,
                    CreateStyleMethod = BuiltInStylesGenerator.CaptionStyle,
                });

            // This is the only primary entry whose StyleType is Character. It is therefore the one
            // non-paragraph style that GetAllPrimaryStyles returns.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.HyperlinkStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Character,
                    IsPrimary = true,
                    UIPriority = 99,
                    CreateStyleMethod = BuiltInStylesGenerator.HyperlinkStyle,
                });

            // Last registration in the chain: a non-primary paragraph style at UIPriority 99.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.TofStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 99,
                    CreateStyleMethod = BuiltInStylesGenerator.TofStyle,
                });
        }

        /// <summary>
        /// Fixes the table registration order. The default normal table entry comes first, then the
        /// BuiltInOffice2010 families, the grid families, the list families and finally the plain
        /// styles. Each family helper adds a base style plus six numbered accent variants, and all
        /// seven share one group and one UIPriority.
        /// </summary>
        private static void InitializeTableStyles()
        {
            // The default normal table style has its own helper, separate from
            // AddPlainTableStyles, although both tag their entries PlainTable.
            BuiltInStyles.AddTableNormalTableStyle();

            // Fourteen families of seven entries each, all tagged BuiltInOffice2010.
            BuiltInStyles.AddOffice2010BuiltinStyles();
            // Seven grid families of seven entries each, all tagged GridTable.
            BuiltInStyles.AddGridTableStyles();
            // Seven list families of seven entries each, all tagged ListTable.
            BuiltInStyles.AddListTableStyles();
            // Table grid, table grid light and five numbered plain tables, all tagged PlainTable.
            BuiltInStyles.AddPlainTableStyles();
        }

        /// <summary>
        /// Registers list families 1 to 7 in ascending order, whatever order the helper methods
        /// appear in below. Their UIPriority values rise by one per family, from 46 for the light
        /// family to 52 for the seventh colorful family. They match the grid families number for
        /// number, so TableStyleGroup, not priority, tells list and grid apart.
        /// </summary>
        private static void AddListTableStyles()
        {
            BuiltInStyles.AddListTable1LightTableStyles();
            BuiltInStyles.AddListTable2TableStyles();
            BuiltInStyles.AddListTable3TableStyles();
            BuiltInStyles.AddListTable4TableStyles();
            BuiltInStyles.AddListTable5DarkTableStyles();
            BuiltInStyles.AddListTable6ColorfulTableStyles();
            BuiltInStyles.AddListTable7ColorfulTableStyles();
        }

        /// <summary>
        /// Grid families 1 to 7. Each family's UIPriority is 45 plus its number: family 1 uses 46,
        /// family 4 uses 49 and family 7 uses 52.
        /// </summary>
        private static void AddGridTableStyles()
        {
            BuiltInStyles.AddGridTable1LightTableStyles();
            BuiltInStyles.AddGridTable2TableStyles();
            BuiltInStyles.AddGridTable3TableStyles();
            BuiltInStyles.AddGridTable4TableStyles();
            BuiltInStyles.AddGridTable5DarkTableStyles();
            BuiltInStyles.AddGridTable6ColorfulTableStyles();
            BuiltInStyles.AddGridTable7ColorfulTableStyles();
        }

        /// <summary>
        /// Calls the fourteen family helpers in an order that does not follow UIPriority. Light
        /// shading (60) and light list (61) come first, then colorful grid (73), colorful list
        /// (72), colorful shading (71), dark list (70), light grid (62), medium grids 1 to 3 (67 to
        /// 69), medium lists 1 and 2 (65, 66) and medium shadings 1 and 2 (63, 64). Ordering these
        /// by priority requires an explicit sort.
        /// </summary>
        private static void AddOffice2010BuiltinStyles()
        {
            BuiltInStyles.AddLightShadingTableStyles();
            BuiltInStyles.AddLightListTableStyles();
            BuiltInStyles.AddColorulGridTableStyles();
            BuiltInStyles.AddColorfulListTableStyles();
            BuiltInStyles.AddColorfulShadingTableStyles();
            BuiltInStyles.AddDarkListTableStyles();
            BuiltInStyles.AddLightGridTableStyles();
            BuiltInStyles.AddMediumGrid1TableStyles();
            BuiltInStyles.AddMediumGrid2TableStyles();
            BuiltInStyles.AddMediumGrid3TableStyles();
            BuiltInStyles.AddMediumList1TableStyles();
            BuiltInStyles.AddMediumList2TableStyles();
            BuiltInStyles.AddMediumShading1TableStyles();
            BuiltInStyles.AddMediumShading2TableStyles();
        }

        /// <summary>
        /// Registers the default normal table style, one of the two names in namesOfDefaultStyles.
        /// It is plain, not primary, and shares UIPriority 59 with the table grid style.
        /// </summary>
        private static void AddTableNormalTableStyle()
        {
            // Unlike the non-table entries in InitializeCreationOfStyles, this one sets
            // TableStyleGroup, so code grouping table styles by that property finds it among the
            // plain tables.
            BuiltInStyles.styleGenerationFunctions.Add(
                            RadDocumentDefaultStyles.DefaultNormalTableStyleName,
                            new BuiltInStyleMetaData()
                            {
                                StyleType = StyleType.Table,
                                TableStyleGroup = TableStyleGroups.PlainTable,
                                IsPrimary = false,
                                UIPriority = 59,
                                CreateStyleMethod = BuiltInStylesGenerator.TableNormalStyle,
                            });
        }

        /// <summary>
        /// Plain-table entries. Table grid keeps 59, while table grid light and the five numbered
        /// plain tables run from 40 to 45. Plain table n therefore uses 40 + n, and table grid
        /// light takes the 40 that would belong to n = 0.
        /// </summary>
        private static void AddPlainTableStyles()
        {
            // Table grid has the same UIPriority, 59, as the default normal table entry, so
            // sorting on priority alone cannot separate the two.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.DefaultTableGridStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.PlainTable,
                    IsPrimary = false,
                    UIPriority = 59,
                    CreateStyleMethod = BuiltInStylesGenerator.TableGridStyle,
                });

            // Table grid light has 40, the lowest UIPriority in the PlainTable group.
            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.TableGridLightStyleName,
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Table,
                   TableStyleGroup = TableStyleGroups.PlainTable,
                   IsPrimary = false,
                   UIPriority = 40,
                   CreateStyleMethod = BuiltInStylesGenerator.TableGridLightStyle,
               });

            // Plain table 1: 40 + 1 = 41.
            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.PlainTable1StyleName,
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Table,
                   TableStyleGroup = TableStyleGroups.PlainTable,
                   IsPrimary = false,
                   UIPriority = 41,
                   CreateStyleMethod = BuiltInStylesGenerator.PlainTable1Style,
               });
            // Plain table 2: 40 + 2 = 42. Like every plain entry it is non-primary, so it appears
            // only through the full or table-type enumerations.
            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.PlainTable2StyleName,
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Table,
                   TableStyleGroup = TableStyleGroups.PlainTable,
                   IsPrimary = false,
                   UIPriority = 42,
                   CreateStyleMethod = BuiltInStylesGenerator.PlainTable2Style,
               });
            // Plain table 3: 43. Its key is a fixed constant rather than an index-built name,
            // unlike the accent variants in the family helpers.
            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.PlainTable3StyleName,
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Table,
                   TableStyleGroup = TableStyleGroups.PlainTable,
                   IsPrimary = false,
                   UIPriority = 43,
                   CreateStyleMethod = BuiltInStylesGenerator.PlainTable3Style,
               });
            // Plain table 4: 44.
            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.PlainTable4StyleName,
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Table,
                   TableStyleGroup = TableStyleGroups.PlainTable,
                   IsPrimary = false,
                   UIPriority = 44,
                   CreateStyleMethod = BuiltInStylesGenerator.PlainTable4Style,
               });

            // Plain table 5: 45, the highest of the numbered plain tables and still below the 59
            // of table grid.
            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.PlainTable5StyleName,
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Table,
                   TableStyleGroup = TableStyleGroups.PlainTable,
                   IsPrimary = false,
                   UIPriority = 45,
                   CreateStyleMethod = BuiltInStylesGenerator.PlainTable5Style,
               });
        }

        /// <summary>
        /// Seventh list family: a base entry plus accents 1 to 6, all ListTable, non-primary,
        /// UIPriority 52. The base key is a fixed constant. Accent keys come from
        /// GetListTable7ColorfulAccentStyleNameByIndex, and index n must pair with the generator
        /// whose name ends AccentnStyle, or a name would produce another variant's look.
        /// </summary>
        private static void AddListTable7ColorfulTableStyles()
        {
            // Base entry keyed by the family's constant name. Its 52 equals GridTable7Colorful's,
            // so priority does not distinguish the two families.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ListTable7ColorfulStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable7ColorfulStyle,
                });

            // Accent 1: the index function returns the key and ListTable7ColorfulAccent1Style
            // generates it. The same pattern repeats up to index 6.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable7ColorfulAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable7ColorfulAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable7ColorfulAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable7ColorfulAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable7ColorfulAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable7ColorfulAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable7ColorfulAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable7ColorfulAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable7ColorfulAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable7ColorfulAccent5Style,
                });

            // Accent 6, the last of the family. If the index function returned a name already
            // registered, this Add would throw and type initialization would fail.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable7ColorfulAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable7ColorfulAccent6Style,
                });
        }

        /// <summary>
        /// Sixth list family, all seven entries at UIPriority 51 in the ListTable group. It is
        /// called after family 5 and before family 7 by AddListTableStyles.
        /// </summary>
        private static void AddListTable6ColorfulTableStyles()
        {
            // Base entry, keyed by a constant and generated by ListTable6ColorfulStyle.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ListTable6ColorfulStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable6ColorfulStyle,
                });

            // Accent 1. As in every family, the index passed to the name function and the digit in
            // the generator name are the same number.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable6ColorfulAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable6ColorfulAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable6ColorfulAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable6ColorfulAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable6ColorfulAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable6ColorfulAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable6ColorfulAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable6ColorfulAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable6ColorfulAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable6ColorfulAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable6ColorfulAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable6ColorfulAccent6Style,
                });
        }

        /// <summary>
        /// Fifth list family, UIPriority 50 throughout, ListTable group, none primary.
        /// </summary>
        private static void AddListTable5DarkTableStyles()
        {
            // Base entry. Its priority matches GridTable5Dark's 50.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ListTable5DarkStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable5DarkStyle,
                });

            // Accent 1, keyed by GetListTable5DarkAccentStyleNameByIndex(1). Indexes 2 to 6 below
            // follow with matching generators.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable5DarkAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable5DarkAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable5DarkAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable5DarkAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable5DarkAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable5DarkAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable5DarkAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable5DarkAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable5DarkAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable5DarkAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable5DarkAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable5DarkAccent6Style,
                });
        }

        /// <summary>
        /// Fourth list family at UIPriority 49. Unlike families 1, 5, 6 and 7, its constant and
        /// name function carry no Light, Dark or Colorful part.
        /// </summary>
        private static void AddListTable4TableStyles()
        {
            // Base entry, keyed by the ListTable4StyleName constant.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ListTable4StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable4Style,
                });

            // Accent 1. All six accents share the base entry's group and priority, so within a
            // family only the name and generator change.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable4AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable4Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable4AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable4Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable4AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable4Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable4AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable4Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable4AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable4Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable4AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable4Accent6Style,
                });
        }

        /// <summary>
        /// Third list family, UIPriority 48, ListTable group.
        /// </summary>
        private static void AddListTable3TableStyles()
        {
            // Base entry, generated by ListTable3Style.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ListTable3StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable3Style,
                });

            // Accent 1. Example trace: GetListTable3AccentStyleNameByIndex(1) gives the key, and
            // GetStyle for that key later runs ListTable3Accent1Style through the stored metadata.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable3AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable3Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable3AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable3Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable3AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable3Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable3AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable3Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable3AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable3Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable3AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable3Accent6Style,
                });
        }

        /// <summary>
        /// Second list family, UIPriority 47.
        /// </summary>
        private static void AddListTable2TableStyles()
        {
            // Base entry, keyed by ListTable2StyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ListTable2StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable2Style,
                });

            // Accent 1, followed by indexes 2 to 6 with the same metadata apart from the
            // generator.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable2AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable2Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable2AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable2Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable2AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable2Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable2AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable2Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable2AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable2Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable2AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable2Accent6Style,
                });
        }

        /// <summary>
        /// First list family, registered first by AddListTableStyles although defined last here.
        /// All seven entries use UIPriority 46, the lowest among the list families.
        /// </summary>
        private static void AddListTable1LightTableStyles()
        {
            // Base entry, keyed by ListTable1LightStyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ListTable1LightStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable1LightStyle,
                });

            // Accent 1 of the light list family.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable1LightAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable1LightAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable1LightAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable1LightAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable1LightAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable1LightAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable1LightAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable1LightAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable1LightAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable1LightAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetListTable1LightAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.ListTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.ListTable1LightAccent6Style,
                });
        }

        /// <summary>
        /// Seventh grid family: a base entry plus six accents, all GridTable, non-primary,
        /// UIPriority 52. It is the last helper AddGridTableStyles calls.
        /// </summary>
        private static void AddGridTable7ColorfulTableStyles()
        {
            // Base entry. Apart from the group value, its metadata matches ListTable7Colorful's
            // base entry.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GridTable7ColorfulStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable7ColorfulStyle,
                });

            // Accent 1, keyed by GetGridTable7ColorfulAccentStyleNameByIndex(1). The grid and list
            // name functions are separate, so their keys must not collide for registration to
            // succeed.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable7ColorfulAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable7ColorfulAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable7ColorfulAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable7ColorfulAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable7ColorfulAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable7ColorfulAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable7ColorfulAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable7ColorfulAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable7ColorfulAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable7ColorfulAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable7ColorfulAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 52,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable7ColorfulAccent6Style,
                });
        }

        /// <summary>
        /// Sixth grid family at UIPriority 51.
        /// </summary>
        private static void AddGridTable6ColorfulTableStyles()
        {
            // Base entry, generated by GridTable6ColorfulStyle.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GridTable6ColorfulStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable6ColorfulStyle,
                });

            // Accent 1, followed by accents 2 to 6 with the same group and priority.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable6ColorfulAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable6ColorfulAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable6ColorfulAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable6ColorfulAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable6ColorfulAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable6ColorfulAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable6ColorfulAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable6ColorfulAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable6ColorfulAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable6ColorfulAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable6ColorfulAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 51,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable6ColorfulAccent6Style,
                });
        }

        /// <summary>
        /// Fifth grid family at UIPriority 50.
        /// </summary>
        private static void AddGridTable5DarkTableStyles()
        {
            // Base entry, keyed by GridTable5DarkStyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GridTable5DarkStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable5DarkStyle,
                });

            // Accent 1 of the dark grid family.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable5DarkAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable5DarkAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable5DarkAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable5DarkAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable5DarkAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable5DarkAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable5DarkAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable5DarkAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable5DarkAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable5DarkAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable5DarkAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 50,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable5DarkAccent6Style,
                });
        }

        /// <summary>
        /// Fourth grid family at UIPriority 49, which is 45 plus the family number 4.
        /// </summary>
        private static void AddGridTable4TableStyles()
        {
            // Base entry, keyed by GridTable4StyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GridTable4StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable4Style,
                });

            // Accent 1. Only the name index and generator differ from the base entry's
            // registration.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable4AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable4Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable4AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable4Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable4AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable4Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable4AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable4Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable4AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable4Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable4AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 49,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable4Accent6Style,
                });
        }

        /// <summary>
        /// Third grid family at UIPriority 48.
        /// </summary>
        private static void AddGridTable3TableStyles()
        {
            // Base entry, generated by GridTable3Style.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GridTable3StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable3Style,
                });

            // Accent 1 of the third grid family.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable3AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable3Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable3AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable3Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable3AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable3Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable3AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable3Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable3AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable3Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable3AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 48,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable3Accent6Style,
                });
        }

        /// <summary>
        /// Second grid family at UIPriority 47.
        /// </summary>
        private static void AddGridTable2TableStyles()
        {
            // Base entry, keyed by GridTable2StyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GridTable2StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable2Style,
                });

            // Accent 1. All six accents here stay non-primary, so none reach GetAllPrimaryStyles.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable2AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable2Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable2AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable2Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable2AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable2Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable2AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable2Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable2AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable2Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable2AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 47,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable2Accent6Style,
                });
        }

        /// <summary>
        /// First grid family at UIPriority 46, the lowest priority used by any grid or list family.
        /// </summary>
        private static void AddGridTable1LightTableStyles()
        {
            // Base entry, keyed by GridTable1LightStyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GridTable1LightStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable1LightStyle,
                });

            // Accent 1 of the light grid family.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable1LightAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable1LightAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable1LightAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable1LightAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable1LightAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable1LightAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable1LightAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable1LightAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable1LightAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable1LightAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetGridTable1LightAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.GridTable,
                    IsPrimary = false,
                    UIPriority = 46,
                    CreateStyleMethod = BuiltInStylesGenerator.GridTable1LightAccent6Style,
                });
        }

        /// <summary>
        /// Second medium shading family, BuiltInOffice2010 group, UIPriority 64. It is the last
        /// helper called by AddOffice2010BuiltinStyles.
        /// </summary>
        private static void AddMediumShading2TableStyles()
        {
            // Base entry, keyed by MediumShading2StyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.MediumShading2StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 64,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading2Style,
                });

            // Accent 1. The group here is BuiltInOffice2010, unlike the GridTable and ListTable
            // families.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading2AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 64,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading2Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading2AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 64,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading2Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading2AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 64,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading2Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading2AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 64,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading2Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading2AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 64,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading2Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading2AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 64,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading2Accent6Style,
                });
        }

        /// <summary>
        /// First medium shading family at UIPriority 63, one below the second family.
        /// </summary>
        private static void AddMediumShading1TableStyles()
        {
            // Base entry, generated by MediumShading1Style.
            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.MediumShading1StyleName,
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Table,
                   TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                   IsPrimary = false,
                   UIPriority = 63,
                   CreateStyleMethod = BuiltInStylesGenerator.MediumShading1Style,
               });

            // Accent 1 of medium shading 1.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading1AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 63,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading1Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading1AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 63,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading1Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading1AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 63,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading1Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading1AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 63,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading1Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading1AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 63,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading1Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumShading1AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 63,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumShading1Accent6Style,
                });
        }

        /// <summary>
        /// Second medium list family at UIPriority 66, registered after medium list 1.
        /// </summary>
        private static void AddMediumList2TableStyles()
        {
            // Base entry, keyed by MediumList2StyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.MediumList2StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 66,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList2Style,
                });

            // Accent 1 of medium list 2.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList2AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 66,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList2Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList2AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 66,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList2Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList2AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 66,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList2Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList2AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 66,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList2Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList2AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 66,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList2Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList2AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 66,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList2Accent6Style,
                });
        }

        /// <summary>
        /// First medium list family at UIPriority 65.
        /// </summary>
        private static void AddMediumList1TableStyles()
        {
            // Base entry, generated by MediumList1Style.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.MediumList1StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 65,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList1Style,
                });

            // Accent 1 of medium list 1.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList1AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 65,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList1Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList1AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 65,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList1Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList1AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 65,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList1Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList1AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 65,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList1Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList1AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 65,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList1Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumList1AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 65,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumList1Accent6Style,
                });
        }

        /// <summary>
        /// Third medium grid family at UIPriority 69, the highest of the three medium grid
        /// families.
        /// </summary>
        private static void AddMediumGrid3TableStyles()
        {
            // Base entry, keyed by MediumGrid3StyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
              RadDocumentDefaultStyles.MediumGrid3StyleName,
              new BuiltInStyleMetaData()
              {
                  StyleType = StyleType.Table,
                  TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                  IsPrimary = false,
                  UIPriority = 69,
                  CreateStyleMethod = BuiltInStylesGenerator.MediumGrid3Style,
              });

            // Accent 1 of medium grid 3.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid3AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 69,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid3Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid3AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 69,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid3Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid3AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 69,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid3Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid3AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 69,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid3Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid3AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 69,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid3Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid3AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 69,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid3Accent6Style,
                });
        }

        /// <summary>
        /// Second medium grid family at UIPriority 68.
        /// </summary>
        private static void AddMediumGrid2TableStyles()
        {
            // Base entry, generated by MediumGrid2Style.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.MediumGrid2StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 68,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid2Style,
                });

            // Accent 1 of medium grid 2.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid2AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 68,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid2Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid2AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 68,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid2Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid2AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 68,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid2Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid2AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 68,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid2Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid2AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 68,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid2Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid2AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 68,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid2Accent6Style,
                });
        }

        /// <summary>
        /// First medium grid family at UIPriority 67. It is called right after the light grid
        /// family, whose priority is 62.
        /// </summary>
        private static void AddMediumGrid1TableStyles()
        {
            // Base entry, keyed by MediumGrid1StyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.MediumGrid1StyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 67,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid1Style,
                });

            // Accent 1 of medium grid 1.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid1AccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 67,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid1Accent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid1AccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 67,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid1Accent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid1AccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 67,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid1Accent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid1AccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 67,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid1Accent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid1AccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 67,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid1Accent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetMediumGrid1AccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 67,
                    CreateStyleMethod = BuiltInStylesGenerator.MediumGrid1Accent6Style,
                });
        }

        /// <summary>
        /// Light grid family at UIPriority 62, registered after dark list (70) despite the lower
        /// value.
        /// </summary>
        private static void AddLightGridTableStyles()
        {
            // Base entry, generated by LightGridStyle.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.LightGridStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 62,
                    CreateStyleMethod = BuiltInStylesGenerator.LightGridStyle,
                });

            // Accent 1 of light grid.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightGridAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 62,
                    CreateStyleMethod = BuiltInStylesGenerator.LightGridAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightGridAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 62,
                    CreateStyleMethod = BuiltInStylesGenerator.LightGridAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightGridAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 62,
                    CreateStyleMethod = BuiltInStylesGenerator.LightGridAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightGridAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 62,
                    CreateStyleMethod = BuiltInStylesGenerator.LightGridAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightGridAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 62,
                    CreateStyleMethod = BuiltInStylesGenerator.LightGridAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightGridAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 62,
                    CreateStyleMethod = BuiltInStylesGenerator.LightGridAccent6Style,
                });
        }

        /// <summary>
        /// Dark list family at UIPriority 70.
        /// </summary>
        private static void AddDarkListTableStyles()
        {
            // Base entry, keyed by DarkListStyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.DarkListStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 70,
                    CreateStyleMethod = BuiltInStylesGenerator.DarkListStyle,
                });

            // Accent 1 of dark list.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetDarkListAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 70,
                    CreateStyleMethod = BuiltInStylesGenerator.DarkListAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetDarkListAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 70,
                    CreateStyleMethod = BuiltInStylesGenerator.DarkListAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetDarkListAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 70,
                    CreateStyleMethod = BuiltInStylesGenerator.DarkListAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetDarkListAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 70,
                    CreateStyleMethod = BuiltInStylesGenerator.DarkListAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetDarkListAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 70,
                    CreateStyleMethod = BuiltInStylesGenerator.DarkListAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetDarkListAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 70,
                    CreateStyleMethod = BuiltInStylesGenerator.DarkListAccent6Style,
                });
        }

        /// <summary>
        /// Colorful shading family at UIPriority 71.
        /// </summary>
        private static void AddColorfulShadingTableStyles()
        {
            // Base entry, generated by ColorfulShadingStyle.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ColorfulShadingStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 71,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulShadingStyle,
                });

            // Accent 1 of colorful shading.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulShadingAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 71,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulShadingAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulShadingAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 71,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulShadingAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulShadingAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 71,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulShadingAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulShadingAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 71,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulShadingAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulShadingAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 71,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulShadingAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulShadingAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 71,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulShadingAccent6Style,
                });
        }

        /// <summary>
        /// Colorful list family at UIPriority 72.
        /// </summary>
        private static void AddColorfulListTableStyles()
        {
            // Base entry, keyed by ColorfulListStyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ColorfulListStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 72,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulListStyle,
                });

            // Accent 1 of colorful list.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulListAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 72,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulListAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulListAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 72,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulListAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulListAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 72,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulListAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulListAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 72,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulListAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulListAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 72,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulListAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulListAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 72,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulListAccent6Style,
                });
        }

        /// <summary>
        /// Colorful grid family at UIPriority 73, the highest priority in the BuiltInOffice2010
        /// group, yet registered third. The helper's name is referenced as spelled by
        /// AddOffice2010BuiltinStyles, so renaming one requires renaming the other.
        /// </summary>
        private static void AddColorulGridTableStyles()
        {
            // Base entry, keyed by ColorfulGridStyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.ColorfulGridStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 73,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulGridStyle,
                });

            // Accent 1 of colorful grid.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulGridAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 73,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulGridAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulGridAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 73,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulGridAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulGridAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 73,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulGridAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulGridAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 73,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulGridAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulGridAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 73,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulGridAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetColorfulGridAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 73,
                    CreateStyleMethod = BuiltInStylesGenerator.ColorfulGridAccent6Style,
                });
        }

        /// <summary>
        /// Light list family at UIPriority 61, registered second in its group.
        /// </summary>
        private static void AddLightListTableStyles()
        {
            // Base entry, generated by LightListStyle.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.LightListStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 61,
                    CreateStyleMethod = BuiltInStylesGenerator.LightListStyle,
                });

            // Accent 1 of light list.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightListAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 61,
                    CreateStyleMethod = BuiltInStylesGenerator.LightListAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightListAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 61,
                    CreateStyleMethod = BuiltInStylesGenerator.LightListAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightListAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 61,
                    CreateStyleMethod = BuiltInStylesGenerator.LightListAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightListAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 61,
                    CreateStyleMethod = BuiltInStylesGenerator.LightListAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightListAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 61,
                    CreateStyleMethod = BuiltInStylesGenerator.LightListAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightListAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 61,
                    CreateStyleMethod = BuiltInStylesGenerator.LightListAccent6Style,
                });
        }

        /// <summary>
        /// Light shading family at UIPriority 60, the lowest in the BuiltInOffice2010 group and the
        /// first family registered there.
        /// </summary>
        private static void AddLightShadingTableStyles()
        {
            // Base entry, keyed by LightShadingStyleName.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.LightShadingStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 60,
                    CreateStyleMethod = BuiltInStylesGenerator.LightShadingStyle,
                });

            // Accent 1 of light shading; accents 2 to 6 below complete the family's seven entries.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightShadingAccentStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 60,
                    CreateStyleMethod = BuiltInStylesGenerator.LightShadingAccent1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightShadingAccentStyleNameByIndex(2),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 60,
                    CreateStyleMethod = BuiltInStylesGenerator.LightShadingAccent2Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightShadingAccentStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 60,
                    CreateStyleMethod = BuiltInStylesGenerator.LightShadingAccent3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightShadingAccentStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 60,
                    CreateStyleMethod = BuiltInStylesGenerator.LightShadingAccent4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightShadingAccentStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 60,
                    CreateStyleMethod = BuiltInStylesGenerator.LightShadingAccent5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetLightShadingAccentStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    TableStyleGroup = TableStyleGroups.BuiltInOffice2010,
                    IsPrimary = false,
                    UIPriority = 60,
                    CreateStyleMethod = BuiltInStylesGenerator.LightShadingAccent6Style,
                });
        }

        /// <summary>
        /// Registers heading levels 1 to 9 as primary paragraph styles, all at UIPriority 9. Level
        /// n is keyed by the name GetHeadingStyleNameByIndex returns for n and paired with
        /// HeadingnStyle; index 4, for example, pairs with Heading4Style. If that function returned
        /// the same name for two indexes, the second Add would throw and type initialization would
        /// fail.
        /// </summary>
        private static void InitializeHeadingStyles()
        {
            // Level 1. Like every heading, it sets no TableStyleGroup because its type is
            // Paragraph.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 9,
                    CreateStyleMethod = BuiltInStylesGenerator.Heading1Style,
                });

            // Level 2, same metadata as level 1 apart from the name and generator.
            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(2),
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Paragraph,
                   IsPrimary = true,
                   UIPriority = 9,
                   CreateStyleMethod = BuiltInStylesGenerator.Heading2Style,
               });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 9,
                    CreateStyleMethod = BuiltInStylesGenerator.Heading3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 9,
                    CreateStyleMethod = BuiltInStylesGenerator.Heading4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 9,
                    CreateStyleMethod = BuiltInStylesGenerator.Heading5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 9,
                    CreateStyleMethod = BuiltInStylesGenerator.Heading6Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(7),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 9,
                    CreateStyleMethod = BuiltInStylesGenerator.Heading7Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(8),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 9,
                    CreateStyleMethod = BuiltInStylesGenerator.Heading8Style,
                });

            // Level 9, the last heading. Nine primary headings plus normal, caption and hyperlink
            // account for all twelve primary entries.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(9),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = true,
                    UIPriority = 9,
                    CreateStyleMethod = BuiltInStylesGenerator.Heading9Style,
                });
        }

        /// <summary>
        /// Registers TOC levels 1 to 9 as non-primary paragraph styles at UIPriority 39. The
        /// generators here are named GetTocnStyle rather than TocnStyle, but pairing still follows
        /// the index: GetTocStyleNameByIndex(5) maps to GetToc5Style.
        /// </summary>
        private static void InitializeTocStyles()
        {
            // Level 1. Being non-primary, TOC styles appear only through GetAllStyles or by exact
            // name.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetTocStyleNameByIndex(1),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 39,
                    CreateStyleMethod = BuiltInStylesGenerator.GetToc1Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.GetTocStyleNameByIndex(2),
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Paragraph,
                   IsPrimary = false,
                   UIPriority = 39,
                   CreateStyleMethod = BuiltInStylesGenerator.GetToc2Style,
               });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetTocStyleNameByIndex(3),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 39,
                    CreateStyleMethod = BuiltInStylesGenerator.GetToc3Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetTocStyleNameByIndex(4),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 39,
                    CreateStyleMethod = BuiltInStylesGenerator.GetToc4Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetTocStyleNameByIndex(5),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 39,
                    CreateStyleMethod = BuiltInStylesGenerator.GetToc5Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetTocStyleNameByIndex(6),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 39,
                    CreateStyleMethod = BuiltInStylesGenerator.GetToc6Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetTocStyleNameByIndex(7),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 39,
                    CreateStyleMethod = BuiltInStylesGenerator.GetToc7Style,
                });

            BuiltInStyles.styleGenerationFunctions.Add(
               RadDocumentDefaultStyles.GetTocStyleNameByIndex(8),
               new BuiltInStyleMetaData()
               {
                   StyleType = StyleType.Paragraph,
                   IsPrimary = false,
                   UIPriority = 39,
                   CreateStyleMethod = BuiltInStylesGenerator.GetToc8Style,
               });

            // Level 9, the last TOC entry.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.GetTocStyleNameByIndex(9),
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 39,
                    CreateStyleMethod = BuiltInStylesGenerator.GetToc9Style,
                });
        }

        /// <summary>
        /// Adds four non-primary note entries at UIPriority 99. The reference styles are
        /// Character-typed and the text styles Paragraph-typed, so
        /// GetAllStyles(StyleType.Character) returns both reference styles together with the
        /// hyperlink style.
        /// </summary>
        private static void InitializeFootNotesAndEndNotes()
        {
            // Footnote reference is Character-typed and is one of the three Character entries in
            // the registry.
            BuiltInStyles.styleGenerationFunctions.Add(RadDocumentDefaultStyles.FootnoteReferenceStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Character,
                    IsPrimary = false,
                    UIPriority = 99,
                    CreateStyleMethod = BuiltInStylesGenerator.FootnoteReferenceStyle,
                });
            // Footnote text is paragraph-typed and pairs with the reference style above.
            BuiltInStyles.styleGenerationFunctions.Add(RadDocumentDefaultStyles.FootnoteTextStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 99,
                    CreateStyleMethod = BuiltInStylesGenerator.FootnoteTextStyle,
                });
            // Endnote reference is Character-typed, mirroring the footnote reference entry.
            BuiltInStyles.styleGenerationFunctions.Add(RadDocumentDefaultStyles.EndnoteReferenceStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Character,
                    IsPrimary = false,
                    UIPriority = 99,
                    CreateStyleMethod = BuiltInStylesGenerator.EndnoteReferenceStyle,
                });
            // Endnote text is paragraph-typed and is the last of the four note entries.
            BuiltInStyles.styleGenerationFunctions.Add(RadDocumentDefaultStyles.EndnoteTextStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 99,
                    CreateStyleMethod = BuiltInStylesGenerator.EndnoteTextStyle,
                });
        }

        /// <summary>
        /// Code block entries use UIPriority 120, the highest value in the registry. The container
        /// is registered as StyleType.Table, while its two line styles are paragraphs.
        /// </summary>
        private static void InitializeCodeBlockStyles()
        {
            // Unlike every other Table-typed entry, this one sets no TableStyleGroup. Code that
            // groups table styles by that property sees whatever value the property holds when
            // left unassigned.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.CodeBlockStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Table,
                    IsPrimary = false,
                    UIPriority = 120,
                    CreateStyleMethod = BuiltInStylesGenerator.CodeBlockStyle,
                });

            // Paragraph style for code block lines, non-primary.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.CodeBlockLineStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 120,
                    CreateStyleMethod = BuiltInStylesGenerator.CodeBlockLineStyle,
                });

            // Second line style, registered separately so that its name and generator differ from
            // the one above.
            BuiltInStyles.styleGenerationFunctions.Add(
                RadDocumentDefaultStyles.CodeBlockLineAltStyleName,
                new BuiltInStyleMetaData()
                {
                    StyleType = StyleType.Paragraph,
                    IsPrimary = false,
                    UIPriority = 120,
                    CreateStyleMethod = BuiltInStylesGenerator.CodeBlockLineAltStyle,
                });
        }
    }
}
