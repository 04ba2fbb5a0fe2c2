/*
 * A paragraph keeps its formatting in a ParagraphProperties object and exposes most of it through
 * properties that only forward to that object. The style property definitions at the end give each
 * value's default and say whether a change needs a new measure or only a new arrange. A lazily
 * created cache of annotation markers is invalidated whenever the paragraph's measure is
 * invalidated, and a change of revision info invalidates the document's revision cache. List
 * questions are answered by looking up ListId and ListLevel in the document's list manager.
 * Paragraphs split off during layout are linked to their layout box in both directions.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Markup;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Lists;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// A paragraph: a block holding inlines (spans, images, annotation markers), with paragraph formatting and an
    /// optional place in a document list.
    /// </summary>
    [ContentProperty("Inlines")]
    public class Paragraph : Block
    {
        internal static readonly Type ParagraphType = typeof(Paragraph);

        /// <summary>
        /// Readonly: created once in the constructor with this paragraph as its owner and never
        /// replaced, so copies transfer values into it rather than swapping the object.
        /// </summary>
        private readonly ParagraphProperties properties;
        private DocumentElementRevisionInfo elementRevisionInfo;

        /// <summary>A paragraph with the formatting of another one (no content).</summary>
        public Paragraph(Paragraph originalParagraph)
            : this()
        {
            // The chained constructor runs first, so properties and Inlines exist before
            // formatting is copied; no inlines are copied.
            this.CopyPropertiesFrom(originalParagraph);
        }

        public Paragraph()
        {
            // The properties object must exist before the tab-stop subscription below is made.
            this.properties = new ParagraphProperties(this);
            // Inlines is built over the element's DocumentElements collection.
            this.Inlines = new InlineCollection(this.DocumentElements);
            // Tab stop changes in the properties are forwarded to OnTabStopsChanged, which
            // invalidates the layout and raises TabStopsChanged.
            this.properties.TabStopsChanged += (s, e) => this.OnTabStopsChanged();
        }

        public InlineCollection Inlines { get; private set; }

        internal override DocumentElementPropertiesBase Properties
        {
            get { return this.properties; }
        }

        public ParagraphProperties ParagraphProperties
        {
            get { return this.properties; }
        }

        /// <summary>
        /// Layout data kept between measures of this paragraph.
        /// </summary>
        internal SizeF PreviousMeasureSize { get; set; }

        private Telerik.WinForms.Documents.Cache.ParagraphChildrenCache cache;

        /// <summary>
        /// The annotation markers among this paragraph's inlines; created on first use and
        /// cleared whenever the paragraph's measure is invalidated.
        /// </summary>
        internal Telerik.WinForms.Documents.Cache.ParagraphChildrenCache Cache
        {
            get
            {
                // The cache is created only on first read; OnInvalidateMeasure never creates it.
                if (this.cache == null)
                {
                    this.cache = new Telerik.WinForms.Documents.Cache.ParagraphChildrenCache(this);
                }

                return this.cache;
            }
        }

        internal override void OnInvalidateMeasure()
        {
            base.OnInvalidateMeasure();
            if (this.cache != null)
            {
                // Only an existing cache is invalidated; a paragraph whose Cache was never read
                // skips this step.
                this.cache.Invalidate();
            }
        }

        #region Revisions

        [XamlCompositePropertySerializable]
        public DocumentElementRevisionInfo ElementRevisionInfo
        {
            get
            {
                return this.elementRevisionInfo;
            }
            set
            {
                // Comparison is by reference: assigning the same object again stores and
                // invalidates nothing, even if its contents changed.
                if (object.ReferenceEquals(this.elementRevisionInfo, value))
                {
                    return;
                }

                this.elementRevisionInfo = value;
                // A paragraph outside a document has no revision cache to invalidate, but the new
                // info is still stored.
                RadDocument document = this.GetRootDocument();
                if (document != null)
                {
                    document.InvalidateRevisionsCache();
                }
            }
        }

        public bool IsDeleted
        {
            // A paragraph without revision info counts as neither deleted nor inserted.
            get { return this.ElementRevisionInfo != null && this.ElementRevisionInfo.IsDeleted; }
        }

        public bool IsInserted
        {
            get { return this.ElementRevisionInfo != null && this.ElementRevisionInfo.IsInserted; }
        }

        public bool HasRevisions
        {
            get { return this.IsDeleted || this.IsInserted; }
        }

        internal override void ClearRevisionInfo()
        {
            base.ClearRevisionInfo();
            // Clearing through the setter also invalidates the document's revision cache when the
            // paragraph is in a document.
            this.ElementRevisionInfo = null;
        }

        #endregion

        #region Formatting

        [XamlSerializable]
        public FlowDirection FlowDirection
        {
            // Like the other formatting properties here, this only forwards to
            // ParagraphProperties, which holds the value.
            get { return this.properties.FlowDirection; }
            set { this.properties.FlowDirection = value; }
        }

        [XamlSerializable]
        public RadTextAlignment TextAlignment
        {
            get { return this.properties.TextAlignment; }
            set { this.properties.TextAlignment = value; }
        }

        [XamlSerializable]
        public double SpacingBefore
        {
            get { return this.properties.SpacingBefore; }
            set { this.properties.SpacingBefore = value; }
        }

        [XamlSerializable]
        public bool AutomaticSpacingBefore
        {
            get { return this.properties.AutomaticSpacingBefore; }
            set { this.properties.AutomaticSpacingBefore = value; }
        }

        [XamlSerializable]
        public double SpacingAfter
        {
            get { return this.properties.SpacingAfter; }
            set { this.properties.SpacingAfter = value; }
        }

        [XamlSerializable]
        public bool AutomaticSpacingAfter
        {
            get { return this.properties.AutomaticSpacingAfter; }
            set { this.properties.AutomaticSpacingAfter = value; }
        }

        [XamlSerializable]
        public double LeftIndent
        {
            get { return this.properties.LeftIndent; }
            set { this.properties.LeftIndent = value; }
        }

        [XamlSerializable]
        public double RightIndent
        {
            get { return this.properties.RightIndent; }
            set { this.properties.RightIndent = value; }
        }

        [XamlSerializable]
        public double FirstLineIndent
        {
            get { return this.properties.FirstLineIndent; }
            set { this.properties.FirstLineIndent = value; }
        }

        /// <summary>
        /// A negative first-line indent, seen from the other side: the amount the following lines are indented more
        /// than the first one.
        /// </summary>
        public double HangingIndent
        {
            // Only a negative first-line indent counts as hanging: FirstLineIndent -18 reads as
            // 18, and a zero or positive one reads as 0.
            get { return this.FirstLineIndent < 0 ? -this.FirstLineIndent : 0; }
            // Setting 18 stores FirstLineIndent -18; setting 0 clears any first-line indent,
            // including a positive one.
            set { this.FirstLineIndent = -value; }
        }

        [XamlSerializable]
        public double LineSpacing
        {
            get { return this.properties.LineSpacing; }
            set { this.properties.LineSpacing = value; }
        }

        [XamlSerializable]
        public LineSpacingType LineSpacingType
        {
            get { return this.properties.LineSpacingType; }
            set { this.properties.LineSpacingType = value; }
        }

        [XamlSerializable]
        public Color Background
        {
            get { return this.properties.Background; }
            set { this.properties.Background = value; }
        }

        [XamlSerializable]
        public int ListLevel
        {
            get { return this.properties.ListLevel; }
            set { this.properties.ListLevel = value; }
        }

        [XamlSerializable]
        public int ListId
        {
            get { return this.properties.ListId; }
            set { this.properties.ListId = value; }
        }

        [XamlSerializable]
        public int OutlineLevel
        {
            get { return this.properties.OutlineLevel; }
            set { this.properties.OutlineLevel = value; }
        }

        [XamlSerializable]
        public bool KeepLines
        {
            get { return this.properties.KeepLines; }
            set { this.properties.KeepLines = value; }
        }

        [XamlSerializable]
        public bool IsLineBreakingRuleEnabled
        {
            get { return this.properties.IsLineBreakingRuleEnabled; }
            set { this.properties.IsLineBreakingRuleEnabled = value; }
        }

        [XamlCompositePropertySerializable]
        public TabStopCollection TabStops
        {
            get { return this.properties.TabStops; }
            set { this.properties.TabStops = value; }
        }

        public event EventHandler TabStopsChanged;

        protected virtual void OnTabStopsChanged()
        {
            // Layout is invalidated before subscribers are told of the change.
            this.InvalidateAssociatedBoxesLayout();
            if (this.TabStopsChanged != null)
            {
                this.TabStopsChanged(this, EventArgs.Empty);
            }
        }

        internal override float LeftMargin
        {
            // A hanging first line starts left of the other lines, so the margin is the leftmost
            // start. LeftIndent 36 with FirstLineIndent -18 gives 18, while a positive first-line
            // indent leaves the margin at 36.
            get { return (float)(this.LeftIndent + Math.Min(0, this.FirstLineIndent)); }
        }

        internal override float RightMargin
        {
            get { return (float)this.RightIndent; }
        }

        /// <summary>
        /// The document's default tab width, or the default when the paragraph is not in a document.
        /// </summary>
        internal double DefaultTabWidth
        {
            get
            {
                RadDocument document = this.GetRootDocument();
                // Outside a document the fixed default is used, so the value can change once the
                // paragraph is inserted.
                return document != null ? document.DefaultTabWidth : DocumentDefaultSettings.DEFAULT_TAB_WIDTH;
            }
        }

        /// <summary>
        /// The paragraph's own tab stops followed by the default ones, every DefaultTabWidth, that lie after them.
        /// </summary>
        private int numberSkip;

        public TabStopCollection GetActualTabStops()
        {
            return this.TabStops;
        }

        #endregion

        #region Lists

        public bool IsInList
        {
            // ListId -1, the default in ListIdProperty, means no list. Any id of 0 or above
            // counts, even one the list manager does not know.
            get { return this.ListId > -1; }
        }

        /// <summary>
        /// Whether the paragraph's list level (in the document's lists; the document is given
        /// because the editor's current paragraph style is not in a document) is numbered.
        /// </summary>
        public bool IsInNumberedList(RadDocument document)
        {
            ListLevelStyle level = this.GetListLevelStyle(document);
            // Every numbering format other than Bullet counts as numbered. A missing list or level
            // makes both this method and IsInBulletedList return false.
            return level != null && level.NumberingFormat != Lists.ListNumberingFormat.Bullet;
        }

        public bool IsInBulletedList(RadDocument document)
        {
            ListLevelStyle level = this.GetListLevelStyle(document);
            return level != null && level.NumberingFormat == Lists.ListNumberingFormat.Bullet;
        }

        /// <summary>The style of the paragraph's list, or null when it is in no list.</summary>
        public ListStyle ListStyle
        {
            get
            {
                RadDocument document = this.GetRootDocument();
                // A list id unknown to the document's list manager gives null rather than a style.
                Lists.DocumentList list = this.IsInList && document != null ? document.ListManager.GetDocumentListById(this.ListId) : null;
                return list != null ? list.Style : null;
            }
        }

        private ListLevelStyle GetListLevelStyle(RadDocument document)
        {
            // A null argument falls back to the paragraph's own document.
            document = document ?? this.GetRootDocument();
            if (!this.IsInList || document == null)
            {
                return null;
            }

            Lists.DocumentList list = document.ListManager.GetDocumentListById(this.ListId);
            // A level at or beyond the list's level count gives null instead of an index error.
            return list != null && this.ListLevel < list.Style.Levels.Count ? list.Style.Levels[this.ListLevel] : null;
        }

        /// <summary>
        /// How many numbers the list skips before this paragraph's number.
        /// </summary>
        /// <summary>
        /// How many numbers the paragraph's list skips before it: the value a file gave (until it
        /// is handed to the list), else the list's.
        /// </summary>
        public int NumberSkip
        {
            set
            {
                // Any value is stored; 0 makes the getter ask the list again.
                this.numberSkip = value;
            }

            get
            {
                // A nonzero stored value wins over the list's own count.
                if (this.numberSkip != 0)
                {
                    return this.numberSkip;
                }

                RadDocument document = this.GetRootDocument();
                if (!this.IsInList || document == null)
                {
                    // Outside a list or a document there is nothing to skip.
                    return 0;
                }

                Lists.DocumentList list = document.ListManager.GetDocumentListById(this.ListId);
                // The list works out the skip for this paragraph; an id the list manager does not
                // know gives 0.
                return list != null ? list.GetNumberSkip(this) : 0;
            }
        }

        public ListItemSerializationData ListItemSerializationData { get; set; }

        /// <summary>
        /// List data read from an older XAML document; turned into a document list when the document is loaded.
        /// </summary>
        public ListItemSerializationInfo ListItemSerializationInfo { get; set; }

        #endregion

        #region State

        /// <summary>
        /// True when the paragraph holds no inlines.
        /// </summary>
        public bool IsEmpty
        {
            // Every inline counts here, annotation markers included.
            get { return this.Inlines.Count == 0; }
        }

        /// <summary>
        /// True when the paragraph holds nothing but annotation markers (bookmarks, comments, fields ...).
        /// </summary>
        public bool IsEmptyIgnoringAnnnotations
        {
            // All is true for an empty sequence, so a paragraph with no inlines also counts as
            // empty here.
            get { return this.Inlines.All(i => i is AnnotationMarkerBase); }
        }

        public bool IsInTable
        {
            // Any table cell among the ancestors counts, so a paragraph in a nested table is in a
            // table too.
            get { return this.GetParentOfType<TableCell>() != null; }
        }

        /// <summary>
        /// True for paragraphs with a heading style (Heading1 ... Heading9, Title).
        /// </summary>
        public bool IsHeading
        {
            get
            {
                string style = this.StyleName;
                // The pattern is not anchored: any name containing Heading followed by a digit
                // from 1 to 9 matches, such as Heading1 or Heading2Char. A null style name is
                // never a heading.
                return style != null && System.Text.RegularExpressions.Regex.IsMatch(style, "Heading[1-9]");
            }
        }

        /// <summary>
        /// The font size of the paragraph mark, taken from its symbol properties.
        /// </summary>
        public double FontSize
        {
            // The paragraph mark's font size lives in the symbol properties, not among the
            // paragraph's own values.
            get { return this.properties.ParagraphSymbolProperties.FontSize; }
            set { this.properties.ParagraphSymbolProperties.FontSize = value; }
        }

        #endregion

        #region Layout and copying

        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            return new ParagraphLayoutBox(this, documentCollection);
        }

        /// <summary>
        /// Makes a new paragraph that is the owner of the given layout box from now on.
        /// </summary>
        /// <summary>
        /// The paragraph split off at a paragraph break typed in the original: it has the
        /// original's formatting, or, when asked, the style the original's style names as next.
        /// </summary>
        internal static Paragraph AssociateBoxWithANewParagraph(Paragraph originalParagraph, ParagraphLayoutBox box, bool applyNextParagraphStyle)
        {
            // The copy constructor takes the original's formatting and revision info but none of
            // its inlines.
            Paragraph paragraph = new Paragraph(originalParagraph);
            StyleDefinition style = originalParagraph.Style;
            // The next style applies only when asked for and when the original's style names a
            // non-empty next style; otherwise the copied formatting stays.
            if (applyNextParagraphStyle && style != null && !string.IsNullOrEmpty(style.NextStyleName))
            {
                paragraph.StyleName = style.NextStyleName;
            }

            // The box and the paragraph are linked both ways, so the new paragraph owns the box it
            // was split into.
            paragraph.FirstLayoutBox = box;
            box.AssociatedDocumentElement = paragraph;
            return paragraph;
        }

        internal static Paragraph AssociateBoxWithANewParagraph(ParagraphLayoutBox box)
        {
            // Unlike the other overload, the new paragraph gets default formatting.
            Paragraph paragraph = new Paragraph();
            paragraph.FirstLayoutBox = box;
            box.AssociatedDocumentElement = paragraph;
            return paragraph;
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new Paragraph();
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            Paragraph fromParagraph = (Paragraph)fromElement;
            // Values are copied into this paragraph's own properties object; the object itself is
            // never shared between paragraphs.
            this.properties.CopyPropertiesFrom(fromParagraph.properties);
            if (fromParagraph.ElementRevisionInfo != null)
            {
                // Revision info is deep copied so the two paragraphs never share one. When the
                // source has none, this paragraph's current info is left as it is.
                this.ElementRevisionInfo = fromParagraph.ElementRevisionInfo.CreateDeepCopy();
            }
        }

        /// <summary>
        /// Removes the spans that hold no text, keeping at least one when the paragraph would otherwise be left
        /// without its formatting span.
        /// </summary>
        internal override void CleanEmptyFormattingSpan()
        {
            Span first = this.Inlines.First as Span;
            // Only the first inline is checked, and it is removed only when it is an empty span
            // with a sibling after it; a lone empty span stays so the paragraph keeps a span.
            if (first != null && string.IsNullOrEmpty(first.Text) && first.NextSibling != null)
            {
                this.Children.Remove(first);
            }
        }

        internal void CleanEmptySpans()
        {
            // ToList takes a snapshot, so removing spans does not change the sequence being
            // enumerated.
            foreach (Span span in this.Inlines.OfType<Span>().Where(s => string.IsNullOrEmpty(s.Text)).ToList())
            {
                this.Children.Remove(span);
            }
        }

        #endregion

        #region Property definitions

        /// <summary>
        /// Each definition gives the property name, whether a change needs a new measure or only a
        /// new arrange, the field in ParagraphProperties that holds the value, and the default used
        /// when nothing is set. Nullable types let an unset value be told apart from one equal to
        /// the default.
        /// </summary>
        public static readonly StylePropertyDefinition<FlowDirection?, ParagraphProperties> FlowDirectionProperty =
            new StylePropertyDefinition<FlowDirection?, ParagraphProperties>("FlowDirection", StylePropertyOptions.AffectsMeasure, p => p.flowDirectionProperty, FlowDirection.LeftToRight);

        /// <summary>
        /// Alignment only moves lines that are already measured, so AffectsArrange is enough.
        /// </summary>
        public static readonly StylePropertyDefinition<RadTextAlignment?, ParagraphProperties> TextAlignmentProperty =
            new StylePropertyDefinition<RadTextAlignment?, ParagraphProperties>("TextAlignment", StylePropertyOptions.AffectsArrange, p => p.textAlignmentProperty, RadTextAlignment.Left);

        public static readonly StylePropertyDefinition<double?, ParagraphProperties> SpacingBeforeProperty =
            new StylePropertyDefinition<double?, ParagraphProperties>("SpacingBefore", StylePropertyOptions.AffectsMeasure, p => p.spacingBeforeProperty, DocumentDefaultSettings.PARAGRAPH_DEFAULT_SPACING_BEFORE);

        public static readonly StylePropertyDefinition<bool?, ParagraphProperties> AutomaticSpacingBeforeProperty =
            new StylePropertyDefinition<bool?, ParagraphProperties>("AutomaticSpacingBefore", StylePropertyOptions.AffectsMeasure, p => p.automaticSpacingBeforeProperty, false);

        public static readonly StylePropertyDefinition<double?, ParagraphProperties> SpacingAfterProperty =
            new StylePropertyDefinition<double?, ParagraphProperties>("SpacingAfter", StylePropertyOptions.AffectsMeasure, p => p.spacingAfterProperty, DocumentDefaultSettings.PARAGRAPH_DEFAULT_SPACING_AFTER);

        public static readonly StylePropertyDefinition<bool?, ParagraphProperties> AutomaticSpacingAfterProperty =
            new StylePropertyDefinition<bool?, ParagraphProperties>("AutomaticSpacingAfter", StylePropertyOptions.AffectsMeasure, p => p.automaticSpacingAfterProperty, false);

        public static readonly StylePropertyDefinition<double?, ParagraphProperties> LeftIndentProperty =
            new StylePropertyDefinition<double?, ParagraphProperties>("LeftIndent", StylePropertyOptions.AffectsMeasure, p => p.leftIndentProperty, 0d);

        public static readonly StylePropertyDefinition<double?, ParagraphProperties> RightIndentProperty =
            new StylePropertyDefinition<double?, ParagraphProperties>("RightIndent", StylePropertyOptions.AffectsMeasure, p => p.rightIndentProperty, 0d);

        public static readonly StylePropertyDefinition<double?, ParagraphProperties> FirstLineIndentProperty =
            new StylePropertyDefinition<double?, ParagraphProperties>("FirstLineIndent", StylePropertyOptions.AffectsMeasure, p => p.firstLineIndentProperty, 0d);

        public static readonly StylePropertyDefinition<double?, ParagraphProperties> LineSpacingProperty =
            new StylePropertyDefinition<double?, ParagraphProperties>("LineSpacing", StylePropertyOptions.AffectsMeasure, p => p.lineSpacingProperty, DocumentDefaultSettings.DEFAULT_LINE_SPACING);

        public static readonly StylePropertyDefinition<LineSpacingType?, ParagraphProperties> LineSpacingTypeProperty =
            new StylePropertyDefinition<LineSpacingType?, ParagraphProperties>("LineSpacingType", StylePropertyOptions.AffectsMeasure, p => p.lineSpacingTypeProperty, Model.LineSpacingType.Auto);

        /// <summary>
        /// Background and its theme variants below change only how lines are arranged and painted,
        /// not their measure.
        /// </summary>
        public static readonly StylePropertyDefinition<Color?, ParagraphProperties> BackgroundProperty =
            new StylePropertyDefinition<Color?, ParagraphProperties>("Background", StylePropertyOptions.AffectsArrange, p => p.backgroundProperty, Colors.Transparent);

        public static readonly StylePropertyDefinition<ThemeColorsEnum?, ParagraphProperties> ThemeBackgroundProperty =
            new StylePropertyDefinition<ThemeColorsEnum?, ParagraphProperties>("ThemeBackground", StylePropertyOptions.AffectsArrange, p => p.themeBackgroundProperty, ThemeColorsEnum.none);

        public static readonly StylePropertyDefinition<string, ParagraphProperties> ThemeFillShadeProperty =
            new StylePropertyDefinition<string, ParagraphProperties>("ThemeFillShade", StylePropertyOptions.AffectsArrange, p => p.themeFillShadeProperty, null);

        public static readonly StylePropertyDefinition<string, ParagraphProperties> ThemeFillTintProperty =
            new StylePropertyDefinition<string, ParagraphProperties>("ThemeFillTint", StylePropertyOptions.AffectsArrange, p => p.themeFillTintProperty, null);

        public static readonly StylePropertyDefinition<int?, ParagraphProperties> ListLevelProperty =
            new StylePropertyDefinition<int?, ParagraphProperties>("ListLevel", StylePropertyOptions.AffectsMeasure, p => p.listLevelProperty, 0);

        /// <summary>
        /// The -1 default is the no-list value that IsInList checks for.
        /// </summary>
        public static readonly StylePropertyDefinition<int?, ParagraphProperties> ListIdProperty =
            new StylePropertyDefinition<int?, ParagraphProperties>("ListId", StylePropertyOptions.AffectsMeasure, p => p.listIdProperty, -1);

        /// <summary>
        /// Outline level has no layout effect, so its options are None.
        /// </summary>
        public static readonly StylePropertyDefinition<int?, ParagraphProperties> OutlineLevelProperty =
            new StylePropertyDefinition<int?, ParagraphProperties>("OutlineLevel", StylePropertyOptions.None, p => p.outlineLevelProperty, 0);

        public static readonly StylePropertyDefinition<bool?, ParagraphProperties> KeepLinesProperty =
            new StylePropertyDefinition<bool?, ParagraphProperties>("KeepLines", StylePropertyOptions.AffectsMeasure, p => p.keepLinesProperty, false);

        /// <summary>
        /// Line breaking rules are on unless a paragraph or style turns them off.
        /// </summary>
        public static readonly StylePropertyDefinition<bool?, ParagraphProperties> IsLineBreakingRuleEnabledProperty =
            new StylePropertyDefinition<bool?, ParagraphProperties>("IsLineBreakingRuleEnabled", StylePropertyOptions.AffectsMeasure, p => p.isLineBreakingRuleEnabledProperty, true);

        #endregion
    }
}
