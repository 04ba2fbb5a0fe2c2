/*
 * Implements a table-of-contents field that keeps its options as switch flags plus switch
 * arguments, reads them from field code and writes them back, and renders the table as a separate
 * document fragment. GetAllParagraphEntries picks the source paragraphs in two passes: headings or
 * outline levels within a range, then TC and sequence fields. It sorts them by document position
 * and records any error in Error. Entries reach the field through AddTableOfContentsEntryInfo,
 * which stores text, TOC style and tab-stop position in entryInfos. GetResultFragment then turns
 * each stored entry into a paragraph through CreateEntry and empties the list. SaveState and
 * RestoreState carry the pending entries and the tab leader across state snapshots.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Every option setter calls InvalidateCode only when the value really changes, so the field
    /// code is rebuilt through BuildCodeOverride after each effective edit.
    /// </summary>
    public class TableOfContentsField : CodeBasedField
    {
        #region Static definitions

        /// <summary>
        /// Field type name returned by FieldTypeName.
        /// </summary>
        public static readonly string FieldType = "TOC";

        /// <summary>
        /// Each boolean option maps to one switch; the \f, \o, \l, \c and \p switches may also
        /// carry an argument, held in the matching FieldProperty.
        /// </summary>
        private const string HyperlinkEntriesSwitch = "\\h";
        private const string IncludeTCEntriesSwitch = "\\f";
        private const string UseOutlineLevelsInRangeSwitch = "\\o";
        private const string UseTCLevelsInRangeSwitch = "\\l";
        private const string UseParagraphsOutlineLevelsSwitch = "\\u";
        private const string IncludeCaptionsSwitch = "\\c";
        private const string DontShowPageNumbersSwitch = "\\n";
        private const string AlignPageNumbersSwitch = "\\p";

        #region Field definitions

        /// <summary>
        /// Dictionary keys under which SaveState stores, and RestoreState reads back, the entry
        /// list and the tab leader.
        /// </summary>
        private static readonly string EntryInfosKey = "EntryInfos";
        private static readonly string TabStopLeaderKey = "TabStopLeader";
        /// <summary>
        /// Definitions the constructor binds to this instance's FieldProperty wrappers, one per
        /// switch argument.
        /// </summary>
        public static readonly FieldPropertyDefinition TCEntryProperty = new FieldPropertyDefinition("TCEntry");
        public static readonly FieldPropertyDefinition OutlineLevelsInRangeProperty = new FieldPropertyDefinition("OutlineLevelsInRange");
        public static readonly FieldPropertyDefinition TCLevelsInRangeProperty = new FieldPropertyDefinition("TCLevelsInRange");
        public static readonly FieldPropertyDefinition CaptionNameProperty = new FieldPropertyDefinition("CaptionName");
        public static readonly FieldPropertyDefinition AlignmentStringProperty = new FieldPropertyDefinition("CaptionName");

        #endregion

        /// <summary>
        /// Result text shown when no entries were added before the result was built.
        /// </summary>
        public static readonly string ErrorString = "No table of contents entries found.";
        /// <summary>
        /// Result text shown when a level range string fails ParseRangeString.
        /// </summary>
        public static readonly string InvalidHeadingLevelRangeErrorString = "Error! Not a valid heading level range.";
        /// <summary>
        /// Bookmark-name prefix built on the hidden bookmark prefix.
        /// </summary>
        internal static readonly string TocPrefix = BookmarkRangeStart.HiddenPrefix + "Toc";

        /// <summary>
        /// Separator placed between entry text and page number when no usable alignment string is
        /// set; a tab moves the number to the right tab stop that CreateEntry adds.
        /// </summary>
        public static readonly string DefaultAlignmentString = "\t";

        #endregion

        #region Fields

        private bool hyperlinkEntries;

        private bool includeTCEntries;

        private bool useOutlineLevels;

        private bool useTCLevels;

        private bool useParagraphsOutlineLevels;

        private bool includeCaptions;

        private bool dontShowPageNumbers;

        private bool alignPageNumbers;

        /// <summary>
        /// Maps each paragraph selected through a TC field to that field's EntryText; filled by
        /// GetAllParagraphEntries, and a later TC field in the same paragraph overwrites the
        /// earlier text.
        /// </summary>
        internal Dictionary<Paragraph, string> paragraphToTc;

        /// <summary>
        /// Leader drawn before the page number; it is not part of the field code, so it survives
        /// only through CopyPropertiesFrom and SaveState/RestoreState.
        /// </summary>
        private TabStopLeader tabStopLeader;

        /// <summary>
        /// Pending entries in the order they were added; GetResultFragment consumes them and then
        /// clears the list.
        /// </summary>
        private readonly List<TableOfContentsEntryInfo> entryInfos;

        #region Field properties

        /// <summary>
        /// Wrappers for the switch arguments; each may hold plain text or a nested field.
        /// </summary>
        private readonly FieldProperty tcEntry;
        private readonly FieldProperty outlineLevels;
        private readonly FieldProperty tcLevels;
        private readonly FieldProperty captionName;
        private readonly FieldProperty alignmentString;

        #endregion

        #endregion

        public TableOfContentsField()
        {
            this.tcEntry = new FieldProperty(this, TableOfContentsField.TCEntryProperty);
            this.outlineLevels = new FieldProperty(this, TableOfContentsField.OutlineLevelsInRangeProperty);
            this.tcLevels = new FieldProperty(this, TableOfContentsField.TCLevelsInRangeProperty);
            this.captionName = new FieldProperty(this, TableOfContentsField.CaptionNameProperty);
            this.alignmentString = new FieldProperty(this, TableOfContentsField.AlignmentStringProperty);

            // Dotted leader by default.
            this.TabStopLeader = Documents.Model.TabStopLeader.Dot;
            this.paragraphToTc = new Dictionary<Paragraph, string>();
            this.entryInfos = new List<TableOfContentsEntryInfo>();
        }

        #region Public Properties

        /// <summary>
        /// Set only by the public GetAllParagraphEntries; when non-empty, GetResultFragment shows
        /// it instead of any entries.
        /// </summary>
        internal string Error { get; private set; }

        public override string FieldTypeName
        {
            get
            {
                return TableOfContentsField.FieldType;
            }
        }

        /// <summary>
        /// Changing the leader does not invalidate code, because no switch encodes it.
        /// </summary>
        internal TabStopLeader TabStopLeader
        {
            get
            {
                return tabStopLeader;
            }
            set
            {
                if (tabStopLeader != value)
                {
                    tabStopLeader = value;
                }
            }
        }

        [XamlSerializable]
        public bool HyperlinkEntries
        {
            get { return this.hyperlinkEntries; }
            set
            {
                if (this.hyperlinkEntries != value)
                {
                    this.hyperlinkEntries = value;
                    InvalidateCode();
                }
            }
        }

        [XamlSerializable]
        public bool IncludeTCEntries
        {
            get { return this.includeTCEntries; }
            set
            {
                if (this.includeTCEntries != value)
                {
                    this.includeTCEntries = value;
                    InvalidateCode();
                }
            }
        }

        /// <summary>
        /// The early return applies only when no nested field is held, so assigning over a nested
        /// field always replaces it and invalidates the code.
        /// </summary>
        [XamlSerializable]
        public string TCEntry
        {
            get
            {
                return this.tcEntry.GetValue();
            }
            set
            {
                if (!this.tcEntry.IsNestedField && this.tcEntry.GetValue() == value)
                {
                    return;
                }
                this.tcEntry.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public bool UseOutlineLevelsInRange
        {
            get { return this.useOutlineLevels; }
            set
            {
                if (this.useOutlineLevels != value)
                {
                    this.useOutlineLevels = value;
                    InvalidateCode();
                }
            }
        }

        /// <summary>
        /// Range string such as "1-3" for the \o switch; GetAllParagraphEntries parses it with
        /// ParseRangeString.
        /// </summary>
        [XamlSerializable]
        public string OutlineLevelsInRange
        {
            get
            {
                return this.outlineLevels.GetValue();
            }
            set
            {
                if (!this.outlineLevels.IsNestedField && this.outlineLevels.GetValue() == value)
                {
                    return;
                }
                this.outlineLevels.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public bool UseTCLevelsInRange
        {
            get { return this.useTCLevels; }
            set
            {
                if (this.useTCLevels != value)
                {
                    this.useTCLevels = value;
                    InvalidateCode();
                }
            }
        }

        /// <summary>
        /// Range string for the \l switch, parsed the same way and matched against TC field levels.
        /// </summary>
        [XamlSerializable]
        public string TCLevelsInRange
        {
            get
            {
                return this.tcLevels.GetValue();
            }
            set
            {
                if (!this.tcLevels.IsNestedField && this.tcLevels.GetValue() == value)
                {
                    return;
                }
                this.tcLevels.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public bool UseParagraphsOutlineLevels
        {
            get { return this.useParagraphsOutlineLevels; }
            set
            {
                if (this.useParagraphsOutlineLevels != value)
                {
                    this.useParagraphsOutlineLevels = value;
                    InvalidateCode();
                }
            }
        }

        [XamlSerializable]
        public bool IncludeCaptions
        {
            get { return this.includeCaptions; }
            set
            {
                if (this.includeCaptions != value)
                {
                    this.includeCaptions = value;
                    InvalidateCode();
                }
            }
        }

        /// <summary>
        /// Sequence identifier for the \c switch; only sequence fields with this SequenceID become
        /// caption entries.
        /// </summary>
        [XamlSerializable]
        public string CaptionName
        {
            get
            {
                return this.captionName.GetValue();
            }
            set
            {
                if (!this.captionName.IsNestedField && this.captionName.GetValue() == value)
                {
                    return;
                }
                this.captionName.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public bool DontShowPageNumbers
        {
            get { return this.dontShowPageNumbers; }
            set
            {
                if (this.dontShowPageNumbers != value)
                {
                    this.dontShowPageNumbers = value;
                    InvalidateCode();
                }
            }
        }

        [XamlSerializable]
        public bool AlignPageNumbers
        {
            get { return this.alignPageNumbers; }
            set
            {
                if (this.alignPageNumbers != value)
                {
                    this.alignPageNumbers = value;
                    InvalidateCode();
                }
            }
        }

        /// <summary>
        /// Only the first character of this string is used as the separator in CreateEntry.
        /// </summary>
        [XamlSerializable]
        public string AlignmentString
        {
            get
            {
                return this.alignmentString.GetValue();
            }
            set
            {
                if (!this.alignmentString.IsNestedField && this.alignmentString.GetValue() == value)
                {
                    return;
                }
                this.alignmentString.SetValue(value);
                this.InvalidateCode();
            }
        }
        #endregion

        /// <summary>
        /// Flags go through the property setters, while the arguments are written straight into the
        /// FieldProperty wrappers without the setters' equality check and InvalidateCode call.
        /// </summary>
        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            this.HyperlinkEntries = fieldCodeExpression.ContainsSwitch(TableOfContentsField.HyperlinkEntriesSwitch);
            this.IncludeTCEntries = fieldCodeExpression.ContainsSwitch(TableOfContentsField.IncludeTCEntriesSwitch);
            this.tcEntry.SetValue(fieldCodeExpression.GetSwitchArgument(TableOfContentsField.IncludeTCEntriesSwitch));
            this.UseOutlineLevelsInRange = fieldCodeExpression.ContainsSwitch(TableOfContentsField.UseOutlineLevelsInRangeSwitch);
            this.outlineLevels.SetValue(fieldCodeExpression.GetSwitchArgument(TableOfContentsField.UseOutlineLevelsInRangeSwitch));
            this.UseTCLevelsInRange = fieldCodeExpression.ContainsSwitch(TableOfContentsField.UseTCLevelsInRangeSwitch);
            this.tcLevels.SetValue(fieldCodeExpression.GetSwitchArgument(TableOfContentsField.UseTCLevelsInRangeSwitch));
            this.UseParagraphsOutlineLevels = fieldCodeExpression.ContainsSwitch(TableOfContentsField.UseParagraphsOutlineLevelsSwitch);
            this.IncludeCaptions = fieldCodeExpression.ContainsSwitch(TableOfContentsField.IncludeCaptionsSwitch);
            this.captionName.SetValue(fieldCodeExpression.GetSwitchArgument(TableOfContentsField.IncludeCaptionsSwitch));
            this.DontShowPageNumbers = fieldCodeExpression.ContainsSwitch(TableOfContentsField.DontShowPageNumbersSwitch);
            this.AlignPageNumbers = fieldCodeExpression.ContainsSwitch(TableOfContentsField.AlignPageNumbersSwitch);
            this.alignmentString.SetValue(fieldCodeExpression.GetSwitchArgument(TableOfContentsField.AlignPageNumbersSwitch));
        }

        protected override void BuildCodeOverride()
        {
            if (this.HyperlinkEntries)
            {
                CodeBuilder.AddSwitch(TableOfContentsField.HyperlinkEntriesSwitch);
            }
            if (this.IncludeTCEntries)
            {
                if (!string.IsNullOrEmpty(this.TCEntry))
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.IncludeTCEntriesSwitch, this.tcEntry);
                }
                else
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.IncludeTCEntriesSwitch);
                }
            }
            if (this.UseOutlineLevelsInRange)
            {
                if (!string.IsNullOrEmpty(this.OutlineLevelsInRange))
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.UseOutlineLevelsInRangeSwitch, this.outlineLevels);
                }
                else
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.UseOutlineLevelsInRangeSwitch);
                }
            }
            if (this.UseTCLevelsInRange)
            {
                if (!string.IsNullOrEmpty(this.TCLevelsInRange))
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.UseTCLevelsInRangeSwitch, this.tcLevels);
                }
                else
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.UseTCLevelsInRangeSwitch);
                }
            }
            if (this.UseParagraphsOutlineLevels)
            {
                CodeBuilder.AddSwitch(TableOfContentsField.UseParagraphsOutlineLevelsSwitch);
            }
            if (this.IncludeCaptions)
            {
                if (!string.IsNullOrEmpty(this.CaptionName))
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.IncludeCaptionsSwitch, this.captionName);
                }
                else
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.IncludeCaptionsSwitch);
                }
            }
            if (this.DontShowPageNumbers)
            {
                CodeBuilder.AddSwitch(TableOfContentsField.DontShowPageNumbersSwitch);
            }
            if (this.AlignPageNumbers)
            {
                if (!string.IsNullOrEmpty(this.AlignmentString))
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.AlignPageNumbersSwitch, this.alignmentString);
                }
                else
                {
                    CodeBuilder.AddSwitch(TableOfContentsField.AlignPageNumbersSwitch);
                }
            }
        }

        /// <summary>
        /// The cast throws InvalidCastException when fromField is not a TableOfContentsField.
        /// Pending entries and the leader are copied too, so the copy can render the same result.
        /// </summary>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);

            TableOfContentsField tableOfContentsField = (TableOfContentsField)fromField;

            this.HyperlinkEntries = tableOfContentsField.HyperlinkEntries;
            this.IncludeTCEntries = tableOfContentsField.IncludeTCEntries;
            this.tcEntry.CopyPropertiesFrom(tableOfContentsField.tcEntry);
            this.UseOutlineLevelsInRange = tableOfContentsField.UseOutlineLevelsInRange;
            this.outlineLevels.CopyPropertiesFrom(tableOfContentsField.outlineLevels);
            this.UseTCLevelsInRange = tableOfContentsField.UseTCLevelsInRange;
            this.tcLevels.CopyPropertiesFrom(tableOfContentsField.tcLevels);
            this.UseParagraphsOutlineLevels = tableOfContentsField.UseParagraphsOutlineLevels;
            this.IncludeCaptions = tableOfContentsField.IncludeCaptions;
            this.captionName.CopyPropertiesFrom(tableOfContentsField.captionName);
            this.DontShowPageNumbers = tableOfContentsField.DontShowPageNumbers;
            this.AlignPageNumbers = tableOfContentsField.AlignPageNumbers;
            this.alignmentString.CopyPropertiesFrom(tableOfContentsField.alignmentString);

            this.TabStopLeader = tableOfContentsField.TabStopLeader;

            this.entryInfos.Clear();
            this.entryInfos.AddRange(tableOfContentsField.entryInfos);
        }

        public override Field CreateInstance()
        {
            return new TableOfContentsField();
        }

        /// <summary>
        /// The checks run in this order: a recorded error wins, then an empty entry list shows
        /// ErrorString, and only then are entries rendered.
        /// </summary>
        protected override DocumentFragment GetResultFragment()
        {
            RadDocument radDocument = new RadDocument();

            if (!string.IsNullOrEmpty(Error))
            {
                return CreateFragmentFromText(Error);
            }

            if (entryInfos.Count == 0)
            {
                return CreateFragmentFromText(TableOfContentsField.ErrorString);
            }

            // When the caret in the host document is not at the start of a paragraph, a line break
            // first puts the table on its own paragraph.
            if (!TableOfContentsField.IsAtParagraphStart(this.Document.CaretPosition))
            {
                radDocument.InsertPublicSubstitute("\r\n", new StyleDefinition());
            }

            // CreateEntry ends every entry with a newline. Because index starts at 1, index ==
            // Count is true only after the final entry, so the single delete runs once; with 3
            // entries it runs after the third.
            int index = 1;
            foreach (TableOfContentsEntryInfo entryInfo in this.entryInfos)
            {
                CreateEntry(entryInfo, radDocument);
                if (index == this.entryInfos.Count)
                {
                    radDocument.DeletePublicSubstitute(true);
                }
                index++;
            }
            // Entries are consumed here, so a second call without new AddTableOfContentsEntryInfo
            // calls yields ErrorString.
            ClearEntryInfos();

            DocumentFragment documentFragmentCopy = new DocumentFragment(radDocument);
            return documentFragmentCopy;
        }

        internal void ClearEntryInfos()
        {
            this.entryInfos.Clear();
        }

        /// <summary>
        /// With an empty entry, the text is the content of the named bookmark, copied from the host
        /// document with revisions stripped. Otherwise the given text is used as is, for example a
        /// TC field's EntryText. The style and tab position are stored for CreateEntry.
        /// </summary>
        internal void AddTableOfContentsEntryInfo(string bookmarkName, string entry, Paragraph originalDocumentParagraph, double tabStopPosition)
        {

            TableOfContentsEntryInfo currentInfo = new TableOfContentsEntryInfo() { BookmarkName = bookmarkName };
            if (string.IsNullOrEmpty(entry))
            {
                BookmarkRangeStart bookmarkStart = Document.GetBookmarkByName(bookmarkName);
                DocumentSelection documentSelection = new DocumentSelection(Document);
                documentSelection.SelectAnnotationRange(bookmarkStart);
                DocumentFragment currentSelection = documentSelection.CopySelectedDocumentElements(true);
                currentSelection = currentSelection.CreateFragmentWithoutRevisions();
                currentInfo.Text = currentSelection.GetText();
            }
            else
            {
                currentInfo.Text = entry;
            }

            // The original entry argument is passed on, so GetTocStyleNameEntry considers TC
            // fields only when explicit entry text was given.
            currentInfo.StyleName = GetTocStyleNameEntry(originalDocumentParagraph, entry);
            currentInfo.TabStopPosition = tabStopPosition;
            entryInfos.Add(currentInfo);
        }

        /// <summary>
        /// Builds one entry paragraph at the caret of the result document. It styles the paragraph
        /// and adds a right tab stop, then inserts the text, an optional separator and
        /// page-reference field, optionally wrapped in a hyperlink, and a trailing newline.
        /// </summary>
        private void CreateEntry(TableOfContentsEntryInfo tableOfContentsEntryInfo, RadDocument resultDocument)
        {
            DocumentFragment contentFragment = new DocumentFragment();
            contentFragment.Add(new Span(tableOfContentsEntryInfo.Text));

            // Layout runs first so the caret position can yield a paragraph box whose paragraph
            // receives the style and tab stop.
            resultDocument.MeasureAndArrangeInDefaultSize();
            Paragraph resultParagraph = resultDocument.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
            resultParagraph.StyleName = tableOfContentsEntryInfo.StyleName;
            resultParagraph.TabStops.Add(new TabStop(TabStopType.Right, tableOfContentsEntryInfo.TabStopPosition, this.TabStopLeader));

            if (!this.DontShowPageNumbers)
            {
                string alignmentString = TableOfContentsField.DefaultAlignmentString;
                // Example: AlignPageNumbers with AlignmentString "-x" gives the separator "-";
                // with AlignPageNumbers off or an empty string the tab is kept.
                if (this.AlignPageNumbers && !string.IsNullOrEmpty(this.AlignmentString))
                {
                    alignmentString = this.AlignmentString[0].ToString();
                }

                contentFragment.Add(new Span(alignmentString));

                PageReferenceField pageReferenceField = new PageReferenceField();
                pageReferenceField.DisplayMode = FieldDisplayMode.Result;
                pageReferenceField.BookmarkName = tableOfContentsEntryInfo.BookmarkName;
                // Evaluated against the host document, where the bookmark lives, not against the
                // result document.
                pageReferenceField.EvaluationContext = new EvaluationContext(Document);

                FieldRangeStart fieldRangeStart = new FieldRangeStart();
                FieldRangeEnd fieldRangeEnd = new FieldRangeEnd();
                // Start and end are paired before being added, so the page number span sits inside
                // a complete field range.
                fieldRangeEnd.PairWithStart(fieldRangeStart);

                fieldRangeStart.Field = pageReferenceField;
                contentFragment.Add(fieldRangeStart);

                // The page number is evaluated now and stored as plain span text inside the range.
                contentFragment.Add(new Span(pageReferenceField.ResultFragment.GetText()));
                contentFragment.Add(fieldRangeStart.End);
            }

            // Every span in the fragment, the page number included, gets the hyperlink style. The
            // whole fragment then becomes the content of an anchor hyperlink that targets the
            // entry's bookmark.
            if (this.HyperlinkEntries)
            {
                foreach (Span currentSpan in contentFragment.EnumerateChildrenOfType<Span>())
                {
                    currentSpan.StyleName = RadDocumentDefaultStyles.HyperlinkStyleName;
                }

                HyperlinkInfo bookmarkHyperlinkInfo = new HyperlinkInfo()
                {
                    IsAnchor = true,
                    NavigateUri = tableOfContentsEntryInfo.BookmarkName
                };

                HyperlinkField hyperlinkField = new HyperlinkField(bookmarkHyperlinkInfo, contentFragment);
                resultDocument.InsertFieldPublicSubstitute(hyperlinkField, FieldDisplayMode.Result);
            }
            else
            {
                resultDocument.InsertFragmentPublicSubstitute(contentFragment);
            }

            // The newline opens the paragraph that the next CreateEntry call styles. Updating
            // layout lets that call's caret lookup see it.
            resultDocument.InsertPublicSubstitute(Environment.NewLine, new StyleDefinition());
            resultDocument.UpdateLayout();
        }

        /// <summary>
        /// Chooses the TOC style by precedence: a caption table, then a heading style's trailing
        /// digit, then an outline level of 1 to 9, then the level of a TC field in the paragraph.
        /// Example: "Heading3" ends in '3', which gives TOC style index 3. A TC field without a
        /// level uses 1; a non-numeric TCLevel returns null, as does a paragraph matching none of
        /// these.
        /// </summary>
        private string GetTocStyleNameEntry(Paragraph originalDocumentParagraph, string entry)
        {
            if (this.IncludeCaptions)
            {
                return RadDocumentDefaultStyles.TofStyleName;
            }

            string originalDocumentParagraphStyleName = originalDocumentParagraph.StyleName;
            if (FieldsHelperMethods.IsHeadingStyleName(originalDocumentParagraph.StyleName))
            {
                char styleNumber = originalDocumentParagraphStyleName[originalDocumentParagraphStyleName.Length - 1];
                return RadDocumentDefaultStyles.GetTocStyleNameByIndex(int.Parse(styleNumber.ToString()));
            }

            if (originalDocumentParagraph.OutlineLevel >= 1 && originalDocumentParagraph.OutlineLevel <= 9)
            {
                return RadDocumentDefaultStyles.GetTocStyleNameByIndex(originalDocumentParagraph.OutlineLevel);
            }

            if (!string.IsNullOrEmpty(entry))
            {
                FieldRangeStart frs = originalDocumentParagraph.EnumerateChildrenOfType<FieldRangeStart>()
                .Where(start => start.Field is TCField).FirstOrDefault();
                if (frs != null)
                {
                    TCField f = frs.Field as TCField;
                    if(f != null)
                    {
                        int outlineLevel = 1;
                        if (f.UseTCLevel)
                        {
                            bool success = int.TryParse(f.TCLevel, out outlineLevel);
                            if (!success)
                            {
                                return null;
                            }
                        }
                        return RadDocumentDefaultStyles.GetTocStyleNameByIndex(outlineLevel);
                    }
                }
            }

            return null;
        }

        /// <summary>
        /// Comparison for List.Sort. It throws when the paragraphs have different root documents,
        /// returns -1 when first starts before second, and otherwise returns 1.
        /// </summary>
        internal static int CompareParagraphsByPositionInDocument(Paragraph first, Paragraph second)
        {
            if (first.GetRootDocument() != second.GetRootDocument())
            {
                throw new ArgumentException("Paragraphs should belong to the same document");
            }

            RadDocument document = first.GetRootDocument();

            if (first == null)
            {
                if (second == null)
                {
                    return 0;
                }
                else
                {
                    return -1;
                }
            }
            else
            {
                if (second == null)
                {
                    return 1;
                }
            }

            DocumentPosition pos1 = new DocumentPosition(document);
            pos1.MoveToStartOfDocumentElement(first);
            DocumentPosition pos2 = new DocumentPosition(document);
            pos2.MoveToStartOfDocumentElement(second);

            if (pos1 < pos2)
            {
                return -1;
            }
            else
            {
                return 1;
            }
        }

        /// <summary>
        /// An empty string means levels 1 to 9. Otherwise the text is split on '-', and only the
        /// first and last pieces are parsed: "2-4" gives [2,3,4] and "3" gives [3]. "0-4", "5-2"
        /// and "a-3" throw InvalidHeadingLevelRangeException, which the public
        /// GetAllParagraphEntries turns into Error.
        /// </summary>
        private int[] ParseRangeString(string rangeString)
        {
            if(string.IsNullOrEmpty(rangeString))
            {
                return new int[] {1,2,3,4,5,6,7,8,9};
            }

            var indexes = rangeString.Split('-');

            int minIndex;
            bool minIndexSucceeded = int.TryParse(indexes[0].Trim(), out minIndex);
            
            int maxIndex;
            bool maxIndexSucceeded = int.TryParse(indexes[indexes.Length - 1].Trim(), out maxIndex);

            if(!minIndexSucceeded || !maxIndexSucceeded || minIndex < 1 || maxIndex > 9 || minIndex > maxIndex)
            {
                throw new InvalidHeadingLevelRangeException("Invaild heading level range.");
            }

            List<int> result = new List<int>();
            for(int i = minIndex; i <= maxIndex; i++)
            {
                result.Add(i);
            }

            return result.ToArray();
        }

        /// <summary>
        /// Skips leading annotation marker boxes in the paragraph box. It is true only when the
        /// paragraph box is a first box, the current inline box is the first child, the first
        /// non-marker box or a collected box, and the offset within the span is 0.
        /// </summary>
        internal static bool IsAtParagraphStart(DocumentPosition documentPosition)
        {
            ParagraphLayoutBox paragraphBox = documentPosition.GetCurrentParagraphBox();
            LayoutBox currentBox = documentPosition.GetCurrentInlineBox();

            List<LayoutBox> markerBoxes = new List<LayoutBox>();
            LayoutBox firstNoMarkerBox = paragraphBox.ChildLayoutBoxes.First;
            while (firstNoMarkerBox is AnnotationMarkerLayoutBox)
            {
                firstNoMarkerBox = firstNoMarkerBox.GetNextSibling();
                markerBoxes.Add(firstNoMarkerBox);
            }
            if (paragraphBox.IsFirstBox)
            {
                if ((firstNoMarkerBox == currentBox || paragraphBox.ChildLayoutBoxes.First == currentBox
                     || markerBoxes.Contains(currentBox)))
                {
                    return (documentPosition.GetCurrentPositionInSpan() == 0);
                }
            }
            return false;
        }

        /// <summary>
        /// Entries and leader are stored only when pagination information is not being saved; the
        /// list is copied, so later clears do not empty the snapshot.
        /// </summary>
        internal override void SaveState(Dictionary<string, object> state, bool savePaginationInformation)
        {
            if (!savePaginationInformation)
            {
                state[TableOfContentsField.EntryInfosKey] = new List<TableOfContentsEntryInfo>(this.entryInfos);
                state[TableOfContentsField.TabStopLeaderKey] = this.TabStopLeader;
            }
        }

        /// <summary>
        /// Entries are cleared before restoring, so a state without the key leaves the list empty,
        /// while a missing leader key keeps the current leader.
        /// </summary>
        internal override void RestoreState(Dictionary<string, object> state)
        {
            this.entryInfos.Clear();

            object entries;
            if (state.TryGetValue(TableOfContentsField.EntryInfosKey, out entries))
            {
                this.entryInfos.AddRange((List<TableOfContentsEntryInfo>)entries);
            }

            object tabStopLeader;
            if (state.TryGetValue(TableOfContentsField.TabStopLeaderKey, out tabStopLeader))
            {
                this.TabStopLeader = (TabStopLeader)tabStopLeader;
            }
        }

        /// <summary>
        /// A TOC's own end marker counts as outside. Any other inline is inside when some TOC field
        /// range contains it, with inclusive passed through to the lookup. A missing root document
        /// yields null and so false.
        /// </summary>
        internal static bool IsInsideToc(Inline span, bool inclusive = false)
        {
            FieldRangeEnd spanEnd = span as FieldRangeEnd;
            if (spanEnd != null && spanEnd.FieldRangeStart.Field is TableOfContentsField)
            {
                return false;
            }
            FieldRangeStart fieldStart = span.GetRootDocument()
                ?.GetContainingAnnotationRanges<FieldRangeStart>(span, f => f.Field is TableOfContentsField, inclusive)
                .FirstOrDefault();
            return fieldStart != null;
        }

        /// <summary>
        /// Resets Error on each call. A bad range string aborts the scan, leaves the result empty
        /// and sets Error for GetResultFragment to show.
        /// </summary>
        internal List<Paragraph> GetAllParagraphEntries()
        {
            List<Paragraph> result = new List<Paragraph>();
            Error = null;
            try
            {
                result = GetAllParagraphEntries(this.EvaluationContext.Document);
            }
            catch (InvalidHeadingLevelRangeException)
            {
                Error = InvalidHeadingLevelRangeErrorString;
            }
            return result;
        }
        /// <summary>
        /// The first pass runs when \o is set or when no TC, TC-level or named caption option
        /// applies. With only \h set, for example, it collects every heading at levels 1 to 9. The
        /// second pass adds TC and caption paragraphs, and the result is then sorted.
        /// </summary>
        private List<Paragraph> GetAllParagraphEntries(RadDocument document)
        {
            List<Paragraph> result = new List<Paragraph>();

            if (this.UseOutlineLevelsInRange || (!this.IncludeTCEntries && !this.UseTCLevelsInRange
                && (!this.IncludeCaptions || (this.IncludeCaptions && string.IsNullOrEmpty(this.CaptionName)))))
            {
                foreach (Paragraph currentParagraph in document.EnumerateChildrenOfType<Paragraph>())
                {
                    // Empty paragraphs and paragraphs whose first inline lies inside a TOC are
                    // skipped, so a table's own entries are never collected again.
                    if (!currentParagraph.IsEmpty)
                    {
                        Inline firstInlineChild = currentParagraph.Children.First.AssociatedDocumentElement as Inline;
                        if ((firstInlineChild == null) || (!TableOfContentsField.IsInsideToc(firstInlineChild, true)))
                        {
                            // Parsed per paragraph, so an invalid range throws on the first
                            // non-empty paragraph outside a TOC.
                            int[] outlineLevels = ParseRangeString(this.OutlineLevelsInRange);
                            if (FieldsHelperMethods.IsHeadingStyleName(currentParagraph.StyleName))
                            {
                                if (outlineLevels.Contains(int.Parse(currentParagraph.StyleName.Last().ToString())))
                                {
                                    result.Add(currentParagraph);
                                }
                            }
                            else if (this.UseParagraphsOutlineLevels && currentParagraph.OutlineLevel >= 1 && currentParagraph.OutlineLevel <= 9 
                                && outlineLevels.Contains(currentParagraph.OutlineLevel))
                            {
                                result.Add(currentParagraph);
                            }
                        }
                    }
                }
            }
            // Field starts inside a TOC are skipped so the table's own fields do not become
            // entries.
            if (this.IncludeTCEntries || this.UseTCLevelsInRange || this.IncludeCaptions)
            {
                foreach (FieldRangeStart frs in document.EnumerateChildrenOfType<FieldRangeStart>())
                {
                    if (TableOfContentsField.IsInsideToc(frs))
                    {
                        continue;
                    }
                    TCField field = (frs.Field as TCField);
                    bool useEntry;

                    if (field != null && (this.IncludeTCEntries || this.UseTCLevelsInRange))
                    {
                        // A TC field matches when its identifier equals TCEntry or both are empty;
                        // TCEntry "F" selects only fields with identifier "F".
                        useEntry = field.TypeIdentifier == this.TCEntry || (string.IsNullOrEmpty(field.TypeIdentifier) && string.IsNullOrEmpty(this.TCEntry));
                        // With \l, a field without its own level counts as level 1 and one with a
                        // non-numeric level is excluded. Example: range "1-2" and field level "3"
                        // exclude the entry.
                        if (this.UseTCLevelsInRange)
                        {
                            int[] tcLevelLimits = this.ParseRangeString(this.TCLevelsInRange);
                            int tcLevel = 0;
                            if (field.UseTCLevel)
                            {
                                if (!int.TryParse(field.TCLevel, out tcLevel))
                                {
                                    useEntry = false;
                                }
                            }
                            else
                            {
                                tcLevel = 1;
                            }
                            useEntry = useEntry && tcLevelLimits.Contains(tcLevel);
                        }

                        if (useEntry)
                        {
                            result.Add((Paragraph)frs.Parent);
                            this.paragraphToTc[(Paragraph)frs.Parent] = field.EntryText;
                        }
                    }

                    SequentialField seqField = (frs.Field as SequentialField);

                    // A sequence field counts only with \c, a non-empty CaptionName and an equal
                    // SequenceID; its paragraph is added only when not already present.
                    if (seqField != null && this.IncludeCaptions && !string.IsNullOrEmpty(this.CaptionName)
                        && seqField.SequenceID == this.CaptionName)
                    {
                        var captionParent = (Paragraph)frs.Parent;
                        if (!result.Contains(captionParent))
                        {
                            result.Add(captionParent);
                        }
                    }
                }
            }

            // Sorting restores document order regardless of which pass found a paragraph.
            result.Sort(TableOfContentsField.CompareParagraphsByPositionInDocument);
            return result;
        }
    }
}
