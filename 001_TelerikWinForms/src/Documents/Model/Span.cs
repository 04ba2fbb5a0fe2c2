/*
 * Models a run of character-formatted text in the document tree and keeps its text in step with
 * the layout boxes that display it. Formatting is held in a SpanProperties instance created per
 * span, and the static StylePropertyDefinition fields supply each setting's name, layout impact
 * and default value. Until the first layout box is initialized, the text lives in a private field.
 * After that, GetText rebuilds it from the associated boxes and SetText rewrites those boxes in
 * place. HasSameStyle decides whether two spans carry equivalent formatting, revisions, hyperlink
 * target and style name. CopyPartOfSpan walks the layout boxes to cut out a text range.
 */
using System;
using System.ComponentModel.Design;
using System.Linq;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;

namespace Telerik.WinForms.Documents.Model
{
    public class Span : Inline
    {
        /// <summary>
        /// Scale applied by CalculateFinalFontSize to superscript and subscript text: a 16-point
        /// span set to Superscript reports 16 * 0.66 = 10.56.
        /// </summary>
        internal static readonly double SUBSCRIPT_FONT_SIZE_FACTOR = 0.66;
        internal static readonly double SUBSCRIPT_BASELINEOFFSET_FACTOR = 0.14;

        /// <summary>
        /// Cleaned text of the span; it is the only copy while no layout box is initialized, and
        /// CreateLayoutBox builds the span's boxes from it.
        /// </summary>
        private string text;
        /// <summary>
        /// Created once in every constructor through the this() chain and bound to this span; all
        /// formatting properties below read and write through it.
        /// </summary>
        private readonly SpanProperties properties;

        #region StyleProperty Definitions

        /// <summary>
        /// Each definition passes a name, layout flags, a selector for the matching backing field
        /// in SpanProperties, and a default. Font family, theme font, style, weight, size, baseline
        /// alignment and flow direction are flagged as affecting box measurement and whole-document
        /// layout; the colour, strikethrough, underline and tag definitions are flagged None.
        /// </summary>
        public static readonly StylePropertyDefinition<FontFamily, SpanProperties> FontFamilyProperty = new StylePropertyDefinition<FontFamily, SpanProperties>("FontFamily", StylePropertyOptions.AffectsBoxesMeasure | StylePropertyOptions.AffectsEntireDocumentLayout, p => p.fontFamilyProperty, new FontFamily("Verdana"));
        public static readonly StylePropertyDefinition<ThemeFontsEnum?, SpanProperties> ThemeFontFamilyProperty = new StylePropertyDefinition<ThemeFontsEnum?, SpanProperties>("ThemeFontFamily", StylePropertyOptions.AffectsBoxesMeasure | StylePropertyOptions.AffectsEntireDocumentLayout, p => p.themeFontFamilyProperty, ThemeFontsEnum.none);
        public static readonly StylePropertyDefinition<FontStyle?, SpanProperties> FontStyleProperty = new StylePropertyDefinition<FontStyle?, SpanProperties>("FontStyle", StylePropertyOptions.AffectsBoxesMeasure | StylePropertyOptions.AffectsEntireDocumentLayout, p => p.fontStyleProperty, FontStyles.Normal);
        public static readonly StylePropertyDefinition<FontWeight?, SpanProperties> FontWeightProperty = new StylePropertyDefinition<FontWeight?, SpanProperties>("FontWeight", StylePropertyOptions.AffectsBoxesMeasure | StylePropertyOptions.AffectsEntireDocumentLayout, p => p.fontWeightProperty, FontWeights.Normal);
        public static readonly StylePropertyDefinition<double?, SpanProperties> FontSizeProperty = new StylePropertyDefinition<double?, SpanProperties>("FontSize", StylePropertyOptions.AffectsBoxesMeasure | StylePropertyOptions.AffectsEntireDocumentLayout, p => p.fontSizeProperty, 16);
        public static readonly StylePropertyDefinition<Color?, SpanProperties> ForeColorProperty = new StylePropertyDefinition<Color?, SpanProperties>("ForeColor", StylePropertyOptions.None, p => p.foreColorProperty, Colors.Black);
        public static readonly StylePropertyDefinition<ThemeColorsEnum?, SpanProperties> ThemeForeColorProperty = new StylePropertyDefinition<ThemeColorsEnum?, SpanProperties>("ThemeForeColor", StylePropertyOptions.None, p => p.themeForeColorProperty, ThemeColorsEnum.none);
        public static readonly StylePropertyDefinition<string, SpanProperties> ThemeForeColorShadeProperty = new StylePropertyDefinition<string, SpanProperties>("ThemeForeColorShade", StylePropertyOptions.None, p => p.themeForeColorShadeProperty, string.Empty);
        public static readonly StylePropertyDefinition<string, SpanProperties> ThemeForeColorTintProperty = new StylePropertyDefinition<string, SpanProperties>("ThemeForeColorTint", StylePropertyOptions.None, p => p.themeForeColorTintProperty, string.Empty);
        public static readonly StylePropertyDefinition<Color?, SpanProperties> UnderlineColorProperty = new StylePropertyDefinition<Color?, SpanProperties>("UnderlineColor", StylePropertyOptions.None, p => p.underlineColorProperty, Colors.Black);
        public static readonly StylePropertyDefinition<ThemeColorsEnum?, SpanProperties> ThemeUnderlineColorProperty = new StylePropertyDefinition<ThemeColorsEnum?, SpanProperties>("ThemeUnderlineColor", StylePropertyOptions.None, p => p.themeUnderlineColorProperty, ThemeColorsEnum.none);
        public static readonly StylePropertyDefinition<string, SpanProperties> ThemeUnderlineColorShadeProperty = new StylePropertyDefinition<string, SpanProperties>("ThemeUnderlineColorShade", StylePropertyOptions.None, p => p.themeUnderlineColorShadeProperty, string.Empty);
        public static readonly StylePropertyDefinition<string, SpanProperties> ThemeUnderlineColorTintProperty = new StylePropertyDefinition<string, SpanProperties>("ThemeUnderlineColorTint", StylePropertyOptions.None, p => p.themeUnderlineColorTintProperty, string.Empty);
        public static readonly StylePropertyDefinition<Color?, SpanProperties> HighlightColorProperty = new StylePropertyDefinition<Color?, SpanProperties>("HighlightColor", StylePropertyOptions.None, p => p.highlightColorProperty, Colors.Transparent);
        public static readonly StylePropertyDefinition<BaselineAlignment?, SpanProperties> BaselineAlignmentProperty = new StylePropertyDefinition<BaselineAlignment?, SpanProperties>("BaselineAlignment", StylePropertyOptions.AffectsBoxesMeasure | StylePropertyOptions.AffectsEntireDocumentLayout, p => p.baselineAlignmentProperty, BaselineAlignment.Baseline);
        public static readonly StylePropertyDefinition<FlowDirection?, SpanProperties> FlowDirectionProperty = new StylePropertyDefinition<FlowDirection?, SpanProperties>("FlowDirection", StylePropertyOptions.AffectsBoxesMeasure | StylePropertyOptions.AffectsEntireDocumentLayout, p => p.flowDirectionProperty, FlowDirection.LeftToRight);
        public static readonly StylePropertyDefinition<bool?, SpanProperties> StrikethroughProperty = new StylePropertyDefinition<bool?, SpanProperties>("Strikethrough", StylePropertyOptions.None, p => p.strikethroughProperty, false);
        public static readonly StylePropertyDefinition<IUnderlineUIDecorationProvider, SpanProperties> UnderlineDecorationProperty = new StylePropertyDefinition<IUnderlineUIDecorationProvider, SpanProperties>("UnderlineDecoration", StylePropertyOptions.None, p => p.underlineDecorationProperty, UnderlineTypes.None);
        /// <summary>
        /// Unlike the other definitions, Tag passes no field selector and defaults to null.
        /// </summary>
        public static readonly StylePropertyDefinition<string, SpanProperties> TagProperty = new StylePropertyDefinition<string, SpanProperties>("Tag", StylePropertyOptions.None, (string)null);

        #endregion

        [XamlSerializable]
        public string Text
        {
            get
            {
                return this.GetText();
            }
            set
            {
                this.SetText(value);
            }
        }

        /// <summary>
        /// Inside a hyperlink the hand cursor always wins; a value set through the setter is still
        /// stored in the base but only shows when the span is outside a hyperlink.
        /// </summary>
        public override System.Windows.Forms.Cursor Cursor
        {
            get
            {
                if (this.IsInHyperlink)
                {
                    return System.Windows.Forms.Cursors.Hand;
                }

                return base.Cursor;
            }
            set
            {
                base.Cursor = value;
            }
        }

        /// <summary>
        /// Derived and read-only: any underline decoration other than UnderlineTypes.None counts as
        /// underlined.
        /// </summary>
        public bool Underline
        {
            get
            {
                return this.UnderlineDecoration != UnderlineTypes.None;
            }
        }

        internal override bool UseStyleToEvaluateProperties
        {
            get
            {
                return true;
            }
        }

        internal bool AreLayoutBoxesCreatedFromContent { get; set; }

        internal override DocumentElementPropertiesBase Properties
        {
            get
            {
                return this.properties;
            }
        }

        internal SpanProperties SpanProperties
        {
            get
            {
                return this.properties;
            }
        }

        /// <summary>
        /// Overridable flag: HasSameStyle never matches a span whose flag is true, and
        /// AssociateBoxWithANewSpan casts such a span to Break.
        /// </summary>
        internal virtual bool IsBreak
        {
            get
            {
                return false;
            }
        }

        #region Properties

        /// <summary>
        /// The public formatting properties from here on forward directly to the SpanProperties
        /// instance and add no logic of their own.
        /// </summary>
        [XamlSerializable]
        public FontFamily FontFamily
        {
            get
            {
                return this.properties.FontFamily;
            }
            set
            {
                this.properties.FontFamily = value;
            }
        }

        [XamlSerializable(ThemeFontsEnum.none)]
        public ThemeFontsEnum ThemeFontFamily
        {
            get
            {
                return this.properties.ThemeFontFamily;
            }
            set
            {
                this.properties.ThemeFontFamily = value;
            }
        }

        [XamlSerializable]
        public FontStyle FontStyle
        {
            get
            {
                return this.properties.FontStyle;
            }
            set
            {
                this.properties.FontStyle = value;
            }
        }

        [XamlSerializable]
        public FontWeight FontWeight
        {
            get
            {
                return this.properties.FontWeight;
            }
            set
            {
                this.properties.FontWeight = value;
            }
        }

        [XamlSerializable]
        public double FontSize
        {
            get
            {
                return this.properties.FontSize;
            }
            set
            {
                this.properties.FontSize = value;
            }
        }

        [XamlSerializable]
        public Color ForeColor
        {
            get
            {
                return this.properties.ForeColor;
            }
            set
            {
                this.properties.ForeColor = value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.none)]
        public ThemeColorsEnum ThemeForeColor
        {
            get
            {
                return this.properties.ThemeForeColor;
            }
            set
            {
                this.properties.ThemeForeColor = value;
            }
        }

        [XamlSerializable]
        public string ThemeForeColorShade
        {
            get
            {
                return this.properties.ThemeForeColorShade;
            }
            set
            {
                this.properties.ThemeForeColorShade = value;
            }
        }

        [XamlSerializable]
        public string ThemeForeColorTint
        {
            get
            {
                return this.properties.ThemeForeColorTint;
            }
            set
            {
                this.properties.ThemeForeColorTint = value;
            }
        }

        [XamlSerializable]
        public Color UnderlineColor
        {
            get
            {
                return this.properties.UnderlineColor;
            }
            set
            {
                this.properties.UnderlineColor = value;
            }
        }

        [XamlSerializable(ThemeColorsEnum.none)]
        public ThemeColorsEnum ThemeUnderlineColor
        {
            get
            {
                return this.properties.ThemeUnderlineColor;
            }
            set
            {
                this.properties.ThemeUnderlineColor = value;
            }
        }

        [XamlSerializable]
        public string ThemeUnderlineColorShade
        {
            get
            {
                return this.properties.ThemeUnderlineColorShade;
            }
            set
            {
                this.properties.ThemeUnderlineColorShade = value;
            }
        }

        [XamlSerializable]
        public string ThemeUnderlineColorTint
        {
            get
            {
                return this.properties.ThemeUnderlineColorTint;
            }
            set
            {
                this.properties.ThemeUnderlineColorTint = value;
            }
        }

        [XamlSerializable]
        public Color HighlightColor
        {
            get
            {
                return this.properties.HighlightColor;
            }
            set
            {
                this.properties.HighlightColor = value;
            }
        }

        [XamlSerializable]
        public BaselineAlignment BaselineAlignment
        {
            get
            {
                return this.properties.BaselineAlignment;
            }
            set
            {
                this.properties.BaselineAlignment = value;
            }
        }

        [XamlSerializable(FlowDirection.LeftToRight)]
        public FlowDirection FlowDirection
        {
            get
            {
                return this.properties.FlowDirection;
            }
            set
            {
                this.properties.FlowDirection = value;
            }
        }

        [XamlSerializable]
        public bool Strikethrough
        {
            get
            {
                return this.properties.Strikethrough;
            }
            set
            {
                this.properties.Strikethrough = value;
            }
        }

        [XamlSerializable]
        public IUnderlineUIDecorationProvider UnderlineDecoration
        {
            get
            {
                return this.properties.UnderlineDecoration;
            }
            set
            {
                this.properties.UnderlineDecoration = value;
            }
        }

        /// <summary>
        /// Tag is compared by plain string equality in HasSameStyle, so null and empty tags do not
        /// match each other there.
        /// </summary>
        [XamlSerializable("")]
        public override string Tag
        {
            get
            {
                return this.properties.Tag;
            }
            set
            {
                this.properties.Tag = value;
            }
        }
        #endregion

        /// <summary>
        /// Every constructor chains here so that properties exists before any Text or property
        /// assignment touches it.
        /// </summary>
        public Span()
        {
            this.properties = new SpanProperties(this);
        }

        /// <summary>
        /// Assignment goes through SetText, so newline sequences are normalized by
        /// TelerikHelper.CleanUpNewLines before storage.
        /// </summary>
        public Span(string text)
            : this()
        {
            this.Text = text;
        }

        /// <summary>
        /// Copies formatting only; the new span's text is left unset.
        /// </summary>
        public Span(Span originalSpan)
            : this()
        {
            this.CopyPropertiesFrom(originalSpan);
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new Span();
        }

        /// <summary>
        /// Base element data is copied first, then the span-specific properties; the cast throws if
        /// fromElement is not a Span.
        /// </summary>
        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);
            Span originalSpan = (Span)fromElement;
            this.Properties.CopyPropertiesFrom(originalSpan.Properties);
        }

        /// <summary>
        /// Windows line breaks are dropped from the copied text, so "a\r\nb" becomes "ab".
        /// </summary>
        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
            Span originalSpan = (Span)fromElement;
            this.Text = originalSpan.Text.Replace("\r\n", string.Empty);
        }

        /// <summary>
        /// Variant that always leaves flow direction out of the comparison.
        /// </summary>
        internal bool HasSameStyleIgnoreStyle(Span other, bool ignoreStyle)
        {
            return this.HasSameStyle(other, false, ignoreStyle);
        }

        /// <summary>
        /// Equality of formatting as used when deciding whether spans are interchangeable. A span
        /// is always equal to itself, and a null or break span never matches.
        /// </summary>
        public virtual bool HasSameStyle(Span other, bool compareFlowDirection = false, bool ignoreStyle = false)
        {
            if (object.ReferenceEquals(this, other))
            {
                return true;
            }

            ignoreStyle = false;
            if (other == null || other.IsBreak)
            {
                return false;
            }

            if (other.Tag != this.Tag)
            {
                return false;
            }

            // Only this span's style properties are iterated; each one is looked up on the other
            // span by its definition.
            foreach (StylePropertyBase stylePropertyBase in this.properties.StyleProperties)
            {
                // Flow direction is skipped unless compareFlowDirection is set. Even when it is
                // compared, a local-versus-inherited mismatch on it is tolerated, and only two
                // local values are checked.
                bool propIsFlow = stylePropertyBase.PropertyDefinition == FlowDirectionProperty;
                if (propIsFlow && !compareFlowDirection)
                {
                    continue;
                }

                StylePropertyBase correspondingStyleProperty = other.GetStyleProperty(stylePropertyBase.PropertyDefinition);

                bool isLocal = stylePropertyBase.ValueSource == RadValueSource.Local;
                bool isCorrespondingLocal = correspondingStyleProperty.ValueSource == RadValueSource.Local;

                // A property set locally on one span but not on the other is a mismatch, even if
                // the effective values happen to coincide.
                if (isLocal != isCorrespondingLocal && !propIsFlow)
                {
                    return false;
                }

                // Values are compared only when both sides are local; inherited or default values
                // are not compared here. For example, two spans that both take FontSize from
                // different styles pass this loop, and the style name check below decides.
                if ((isLocal && isCorrespondingLocal) && !object.Equals(stylePropertyBase.GetValueAsObject(null), correspondingStyleProperty.GetValueAsObject(null)))
                {
                    return false;
                }
            }

            // Revision state must agree. When both spans carry revisions, RevisionInfo.ShouldMerge
            // must accept the pair, and the formatting recorded before the revision must match in
            // style name and local values.
            bool hasRevisions = this.Properties.HasRevisions;
            bool otherHasRevisions = other.Properties.HasRevisions;

            if (hasRevisions != otherHasRevisions)
            {
                return false;
            }

            if (hasRevisions)
            {
                if (!RevisionInfo.ShouldMerge(this.Properties.RevisionInfo, other.Properties.RevisionInfo))
                {
                    return false;
                }

                if (this.Properties.OriginalProperties.RealStyleName != other.Properties.OriginalProperties.RealStyleName)
                {
                    return false;
                }

                if (!this.Properties.OriginalProperties.HasSameLocalValues(other.Properties.OriginalProperties))
                {
                    return false;
                }
            }

            // Hyperlink URL and target must be identical; any difference makes the spans unequal
            // regardless of formatting.
            if (this.URLInternal == other.URLInternal && 
                this.TargetInternal == other.TargetInternal)
            {
                if (!ignoreStyle)
                {
                    return this.StyleName == other.StyleName;
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Copies from documentPosition up to endPosition within this span's boxes; null is
        /// returned when the range holds no text.
        /// </summary>
        public override Inline CopyFromPositionToEndOfInline(DocumentPosition documentPosition, DocumentPosition endPosition)
        {
            Span spanToReturn = this.CopyPartOfSpan(documentPosition, endPosition, false);
            return spanToReturn;
        }

        /// <summary>
        /// Copies from the start of the span that owns the end position's box up to endPosition;
        /// null when empty.
        /// </summary>
        public override Inline CopyFromStartOfInlineToEndPosition(DocumentPosition endPosition)
        {
            Span spanToReturn = this.CopyPartOfSpan(null, endPosition, true);
            return spanToReturn;
        }

        /// <summary>
        /// Builds a copy of this span holding only the text between two positions. The walk starts
        /// at the start position's box, or at the first box of the element owning the end box. It
        /// then moves through sibling boxes until it reaches the end box or a box belonging to
        /// another element.
        /// </summary>
        private Span CopyPartOfSpan(DocumentPosition startPosition, DocumentPosition endPosition, bool shouldCopyFromTheBeginning)
        {
            // The copy carries this span's formatting; its text is overwritten at the end of the
            // method.
            Span spanToReturn = (Span)this.CreateElementCopy();
            StringBuilder spanText = new StringBuilder();

            LayoutBox endBox = endPosition.GetCurrentSpanBox();
            LayoutBox currentBox;

            if (!shouldCopyFromTheBeginning)
            {
                currentBox = startPosition.GetCurrentSpanBox();
            }
            else
            {
                currentBox = endBox.AssociatedDocumentElement.FirstLayoutBox;
            }

            DocumentElement documentElement = currentBox.AssociatedDocumentElement;

            do
            {
                SpanLayoutBox spanLayoutBox = currentBox as SpanLayoutBox;
                if (spanLayoutBox != null)
                {
                    // Called with includeNewLine false, so paragraph-end Enter symbols add nothing
                    // and line or page breaks add their own symbol strings.
                    string boxText = GetInlineBoxText(spanLayoutBox, false);

                    int startPositionInCurrentBox = 0;
                    int endPositionInCurrentBox = boxText.Length;

                    if (currentBox == endBox)
                    {
                        // An end offset of 0 in the end box means nothing from that box belongs to
                        // the range, so the loop stops before appending.
                        endPositionInCurrentBox = endPosition.GetCurrentPositionInSpan();
                        if (endPositionInCurrentBox == 0)
                        {
                            break;
                        }
                    }

                    if (!shouldCopyFromTheBeginning && spanLayoutBox == startPosition.GetCurrentSpanBox())
                    {
                        startPositionInCurrentBox = startPosition.GetCurrentPositionInSpan();
                    }

                    // Trims the box text only when the range starts or ends inside it. For box
                    // text "Hello" with start offset 1 and end offset 4, Substring(1, 3) gives
                    // "ell".
                    if (startPositionInCurrentBox != 0 ||
                        endPositionInCurrentBox < boxText.Length)
                    {
                        boxText = boxText.Substring(startPositionInCurrentBox, endPositionInCurrentBox - startPositionInCurrentBox);
                    }

                    spanText.Append(boxText);
                }

                if (currentBox == endBox)
                {
                    break;
                }

                // Stepping past the element's last box yields either null or a box of another
                // element, and both end the loop.
                currentBox = DocumentStructureCollection.GetNextSiblingForDocumentElement(currentBox, null);
            }
            while (currentBox != null && currentBox.AssociatedDocumentElement == documentElement);

            spanToReturn.Text = spanText.ToString();

            // An empty range produces null rather than an empty span, so callers must handle a
            // null result.
            if (string.IsNullOrEmpty(spanToReturn.Text))
            {
                return null;
            }
            
            return spanToReturn;
        }

        /// <summary>
        /// Returns FontSize scaled by SUBSCRIPT_FONT_SIZE_FACTOR for superscript or subscript
        /// alignment, and FontSize unchanged otherwise.
        /// </summary>
        public double CalculateFinalFontSize()
        {
            var baselineAlignment = this.BaselineAlignment;
            if ((baselineAlignment == BaselineAlignment.Superscript || baselineAlignment == BaselineAlignment.Subscript))
            {
                return this.FontSize * SUBSCRIPT_FONT_SIZE_FACTOR;
            }

            return this.FontSize;
        }

        /// <summary>
        /// Uses the stored field rather than GetText, so the boxes are built from the text kept
        /// before layout.
        /// </summary>
        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            return SpanLayoutBox.CreateSpanLayoutBox(this, documentCollection, this.text);
        }

        /// <summary>
        /// Before layout the stored field is returned as is. Afterwards the text is rebuilt by
        /// concatenating every associated box's text with includeNewLine false, so edits made
        /// through the boxes are reflected.
        /// </summary>
        internal virtual string GetText()
        {
            if (!this.IsFirstLayoutBoxInitialized)
            {
                return this.text;
            }

            StringBuilder text = new StringBuilder();
            foreach (LayoutBox boxWithTheSameStyle in this.GetAssociatedLayoutBoxes())
            {
                // Every associated box is assumed to be a SpanLayoutBox; the cast throws
                // otherwise.
                SpanLayoutBox spanLayoutBox = (SpanLayoutBox)boxWithTheSameStyle;
                text.Append(GetInlineBoxText(spanLayoutBox));
            }
            return text.ToString();
        }

        /// <summary>
        /// Normalizes newlines, then updates both the layout boxes and the field. The field is
        /// always written last, including for a span that has no parent.
        /// </summary>
        internal virtual void SetText(string value)
        {
            string newText = TelerikHelper.CleanUpNewLines(value);

            // Once the span has a parent, empty text is rejected with InvalidOperationException;
            // an unparented span may hold an empty string.
            if (this.Parent != null && newText == string.Empty)
            {
                throw new InvalidOperationException("Span, which is already added to document cannot be set to string.Empty.");
            }

            // When laid out, all associated boxes except the first are removed so that the first
            // box alone can carry the new text.
            if (this.Parent != null && this.IsFirstLayoutBoxInitialized)
            {
                LayoutBox[] boxesWithTheSameStyle = this.GetAssociatedLayoutBoxes().ToArray();
                // Starts at 1 because the first box is reused rather than removed.
                for (int i = 1; i < boxesWithTheSameStyle.Length; ++i)
                {
                    FormattingSymbolLayoutBox formattingSymbol = boxesWithTheSameStyle[i] as FormattingSymbolLayoutBox;
                    // Boxes showing the Enter symbol are kept, so the paragraph end survives the
                    // text replacement.
                    if (formattingSymbol == null || formattingSymbol.FormattingSymbol != FormattingSymbols.Enter)
                    {
                        boxesWithTheSameStyle[0].DocumentCollection.RemoveChild(boxesWithTheSameStyle[i]);
                    }
                }

                // A formatting-symbol box cannot simply take new text, so it is replaced by a
                // fresh SpanLayoutBox. Other first boxes are updated in place.
                FormattingSymbolLayoutBox formattingSymbolBox = boxesWithTheSameStyle[0] as FormattingSymbolLayoutBox;
                if (formattingSymbolBox == null)
                {
                    ((SpanLayoutBox)boxesWithTheSameStyle[0]).Update(newText);
                }
                else
                {
                    SpanLayoutBox spanLayoutBox = new SpanLayoutBox(this, this.FirstLayoutBox.DocumentCollection);

                    // Inserting the new box before the symbol box and then removing the symbol box
                    // keeps the new box at the same position in the collection.
                    formattingSymbolBox.DocumentCollection.AddSiblingBefore(formattingSymbolBox, spanLayoutBox);
                    formattingSymbolBox.DocumentCollection.RemoveChild(formattingSymbolBox);

                    spanLayoutBox.Update(newText);
                }
            }
            this.text = newText;
        }

        /// <summary>
        /// Maps an inline layout box to the characters it represents. Space and Tab give their
        /// symbol strings. Enter gives nothing unless includeNewLine is set. Line and page breaks
        /// give their own symbols, or ENTER when includeNewLine is set. For example, a LineBreak
        /// box read with includeNewLine true yields ENTER.
        /// </summary>
        internal static string GetInlineBoxText(InlineLayoutBox inlineLayoutBox, bool includeNewLine = false)
        {
            string text = "";
            FormattingSymbolLayoutBox symbolLayoutBox = inlineLayoutBox as FormattingSymbolLayoutBox;
            if (symbolLayoutBox != null)
            {
                switch (symbolLayoutBox.FormattingSymbol)
                {
                    case FormattingSymbols.Space:
                        return text + FormattingSymbolLayoutBox.SPACE;
                    case FormattingSymbols.Enter:
                        return text + (!includeNewLine ? string.Empty : FormattingSymbolLayoutBox.ENTER);
                    case FormattingSymbols.Tab:
                        return text + FormattingSymbolLayoutBox.TAB;
                    case FormattingSymbols.LineBreak:
                        return text + (!includeNewLine ? FormattingSymbolLayoutBox.LINE_BREAK : FormattingSymbolLayoutBox.ENTER);
                    case FormattingSymbols.PageBreak:
                        return text + (!includeNewLine ? FormattingSymbolLayoutBox.PAGE_BREAK : FormattingSymbolLayoutBox.ENTER);
                }
            }
            // Annotation markers contribute no text. Any other box that is not a span box,
            // including a symbol box with an unlisted symbol value, stands in as a single space.
            if (inlineLayoutBox is AnnotationMarkerLayoutBox)
            {
                return string.Empty;
            }

            if (!(inlineLayoutBox is SpanLayoutBox))
            {
                return " ";
            }
            return text + inlineLayoutBox.Text;
        }

        /// <summary>
        /// Moves spanLayoutBox, and every following box still associated with originalSpan, onto a
        /// new element with the same formatting. A break source gets a new Break of the same
        /// BreakType for this box only and returns false. Otherwise the method returns true only if
        /// at least one further box was reassigned.
        /// </summary>
        public static bool AssociateBoxWithANewSpan(Span originalSpan, SpanLayoutBox spanLayoutBox)
        {
            Span currentSpan;
            if (originalSpan.IsBreak)
            {
                Break newBreak = new Break(((Break)originalSpan).BreakType);
                spanLayoutBox.AssociatedDocumentElement = newBreak;
                newBreak.FirstLayoutBox = spanLayoutBox;

                return false;
            }

            // The copy constructor takes formatting only; the new span's text comes from the boxes
            // reassigned to it.
            currentSpan = new Span(originalSpan);
            spanLayoutBox.AssociatedDocumentElement = currentSpan;
            currentSpan.FirstLayoutBox = spanLayoutBox;

            bool newFirstLayoutBoxWasOverwritten = false;
            // Each step searches from the current box for the next box still tied to originalSpan,
            // so reassigning boxes as they are found does not stop the walk early.
            SpanLayoutBox currentLayoutBox = (SpanLayoutBox)DocumentStructureCollection.GetNextAssociatedLayoutBox(spanLayoutBox, originalSpan);
            while (currentLayoutBox != null)
            {
                currentLayoutBox.AssociatedDocumentElement = currentSpan;
                currentLayoutBox = (SpanLayoutBox)DocumentStructureCollection.GetNextAssociatedLayoutBox(currentLayoutBox, originalSpan);
                newFirstLayoutBoxWasOverwritten = true;
            }

            return newFirstLayoutBoxWasOverwritten;
        }

        /// <summary>
        /// Clears the URL and resets the style name to empty; TargetInternal is left as it was.
        /// </summary>
        internal void RemoveHyperlinkStyle()
        {
            this.URLInternal = null;
            this.StyleName = string.Empty;
        }
    }
}
