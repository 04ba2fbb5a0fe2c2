/*
 * Holds the paragraph-level formatting values, each backed by a typed style property created in
 * InitProperties. Each public property's getter unwraps the nullable result of GetValueOrDefault,
 * and its setter stores a local value. A nested SpanProperties describes the paragraph mark's
 * character formatting; every constructor registers its style properties in this container, and
 * owner changes are forwarded to it. Tab stops live in a separate collection whose Changed event
 * is relayed as TabStopsChanged; they count toward IsEmpty and are copied by CopyPropertiesFrom.
 * ValidateStyleType limits style assignment to paragraph styles.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Themes;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Represents all the properties applicable to the <see cref="Paragraph"/>.
    /// </summary>
    public class ParagraphProperties : DocumentElementPropertiesBase
    {
        #region StyleProperties

        /// <summary>
        /// These values are nullable, but the public getters below call .Value on the resolved
        /// result, so a null result there would throw InvalidOperationException.
        /// </summary>
        internal StyleProperty<FlowDirection?, ParagraphProperties> flowDirectionProperty;
        /// <summary>
        /// Created as ParagraphTextAlignmentProperty, which supplies the enclosing table cell's
        /// alignment as its parent value override.
        /// </summary>
        internal StyleProperty<RadTextAlignment?, ParagraphProperties> textAlignmentProperty;
        internal StyleProperty<double?, ParagraphProperties> spacingBeforeProperty;
        internal StyleProperty<bool?, ParagraphProperties> automaticSpacingBeforeProperty;
        internal StyleProperty<double?, ParagraphProperties> spacingAfterProperty;
        internal StyleProperty<bool?, ParagraphProperties> automaticSpacingAfterProperty;
        internal StyleProperty<double?, ParagraphProperties> leftIndentProperty;
        internal StyleProperty<double?, ParagraphProperties> rightIndentProperty;
        internal StyleProperty<double?, ParagraphProperties> firstLineIndentProperty;
        internal StyleProperty<double?, ParagraphProperties> lineSpacingProperty;
        internal StyleProperty<LineSpacingType?, ParagraphProperties> lineSpacingTypeProperty;
        internal StyleProperty<Color?, ParagraphProperties> backgroundProperty;
        internal StyleProperty<ThemeColorsEnum?, ParagraphProperties> themeBackgroundProperty;
        internal StyleProperty<string, ParagraphProperties> themeFillShadeProperty;
        internal StyleProperty<string, ParagraphProperties> themeFillTintProperty;
        /// <summary>
        /// Character formatting of the paragraph mark; it is created in each constructor and
        /// replaced through ParagraphSymbolProperties.
        /// </summary>
        SpanProperties paragraphSymbolProperties;

        internal StyleProperty<int?, ParagraphProperties> listLevelProperty;
        /// <summary>
        /// Created as ListIdProperty rather than as the generic StyleProperty.
        /// </summary>
        internal ListIdProperty listIdProperty;
        internal StyleProperty<int?, ParagraphProperties> outlineLevelProperty;
        internal StyleProperty<bool?, ParagraphProperties> keepLinesProperty;
        internal StyleProperty<bool?, ParagraphProperties> isLineBreakingRuleEnabledProperty;

        /// <summary>
        /// Assigned only through the TabStops setter, which keeps the Changed subscription pointed
        /// at the current collection.
        /// </summary>
        TabStopCollection tabStops;

        #endregion

        #region Properties

        [XamlSerializable]
        public FlowDirection FlowDirection
        {
            get
            {
                // GetValueOrDefault resolves the value and .Value unwraps it; the other
                // nullable-backed getters in this region follow the same pattern.
                return this.flowDirectionProperty.GetValueOrDefault().Value;
            }
            set
            {
                // Setters store a local value with SetValue; among the style-backed setters, only
                // OutlineLevel validates its input first.
                this.flowDirectionProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public RadTextAlignment TextAlignment
        {
            get
            {
                return this.textAlignmentProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.textAlignmentProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public double SpacingBefore
        {
            get
            {
                return this.spacingBeforeProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.spacingBeforeProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public bool AutomaticSpacingBefore
        {
            get
            {
                return this.automaticSpacingBeforeProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.automaticSpacingBeforeProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public double SpacingAfter
        {
            get
            {
                return this.spacingAfterProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.spacingAfterProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public bool AutomaticSpacingAfter
        {
            get
            {
                return this.automaticSpacingAfterProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.automaticSpacingAfterProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public double LeftIndent
        {
            get
            {
                return this.leftIndentProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.leftIndentProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public double RightIndent
        {
            get
            {
                return this.rightIndentProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.rightIndentProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public double FirstLineIndent
        {
            get
            {
                return this.firstLineIndentProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.firstLineIndentProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public double LineSpacing
        {
            get
            {
                return this.lineSpacingProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.lineSpacingProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public LineSpacingType LineSpacingType
        {
            get
            {
                return this.lineSpacingTypeProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.lineSpacingTypeProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public Color Background
        {
            get
            {
                return this.backgroundProperty.GetValueOrDefault().Value;
            }

            set
            {
                // The old value is read before storing so that a real change can be detected.
                Color oldValue = this.Background;

                this.backgroundProperty.SetValue(value);

                // An explicit color that differs from the old one clears any theme background. For
                // example, with a theme color set, changing white to red sets ThemeBackground to
                // none, while setting the same color again leaves the theme in place.
                if (oldValue != value && this.ThemeBackground != ThemeColorsEnum.none)
                {
                    this.ThemeBackground = ThemeColorsEnum.none;
                }
            }
        }

        /// <summary>
        /// ThemeColorsEnum.none is the same value the Background setter writes when it drops the
        /// theme color.
        /// </summary>
        [XamlSerializable(ThemeColorsEnum.none)]
        public ThemeColorsEnum ThemeBackground
        {
            get
            {
                return this.themeBackgroundProperty.GetValueOrDefault().Value;
            }

            set
            {
                this.themeBackgroundProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public string ThemeFillShade
        {
            get
            {
                // Returned without .Value, because the stored type is a reference type.
                return themeFillShadeProperty.GetValueOrDefault();
            }
            set
            {
                this.themeFillShadeProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public string ThemeFillTint
        {
            get
            {
                return themeFillTintProperty.GetValueOrDefault();
            }
            set
            {
                this.themeFillTintProperty.SetValue(value);
            }
        }

        internal SpanProperties ParagraphSymbolProperties
        {
            get
            {
                return this.paragraphSymbolProperties;
            }
            set
            {
                // The replacement is given this container's owning document element, so both point
                // at the same element.
                this.paragraphSymbolProperties = value;
                this.paragraphSymbolProperties.SetDocumentElementOwner(this.OwnerDocumentElement);
            }
        }

        [XamlSerializable]
        internal double FontSize
        {
            get
            {
                // The value is delegated to the paragraph mark's SpanProperties, so it is stored
                // there and not in a paragraph-level style property.
                return this.paragraphSymbolProperties.FontSize;
            }

            set
            {
                this.paragraphSymbolProperties.FontSize = value;
            }
        }

        [XamlSerializable(0)]
        public int ListLevel
        {
            get
            {
                return this.listLevelProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.listLevelProperty.SetValue(value);
            }
        }

        [XamlSerializable(-1)]
        public int ListId
        {
            get
            {
                return this.listIdProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.listIdProperty.SetValue(value);
            }
        }

        [XamlSerializable(0)]
        public int OutlineLevel
        {
            get
            {
                return this.outlineLevelProperty.GetValueOrDefault().Value;
            }
            set
            {
                // Values outside 0 to 9 throw before anything is stored, so an out-of-range level
                // never reaches the style property.
                Guard.ThrowExceptionIfNotInRange(0, 9, value, "value");
                this.outlineLevelProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        [EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public bool KeepLines
        {
            get
            {
                return this.keepLinesProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.keepLinesProperty.SetValue(value);
            }
        }

        [XamlSerializable]
        public bool IsLineBreakingRuleEnabled
        {
            get
            {
                return this.isLineBreakingRuleEnabledProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.isLineBreakingRuleEnabledProperty.SetValue(value);
            }
        }

        #endregion

        /// <summary>
        /// All three constructors build the paragraph mark's SpanProperties with the same kind of
        /// owner, then also register its style properties in this container.
        /// </summary>
        public ParagraphProperties(StyleDefinition owner)
            : base(owner)
        {
            this.paragraphSymbolProperties = new SpanProperties(owner);
            this.RegisterParagraphSymbolProperties();
        }

        public ParagraphProperties(DocumentElement owner)
            : base(owner)
        {
            this.paragraphSymbolProperties = new SpanProperties(owner);
            this.RegisterParagraphSymbolProperties();
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public ParagraphProperties()
        {
            // This form creates the paragraph mark's SpanProperties without an owner.
            this.paragraphSymbolProperties = new SpanProperties();
            this.RegisterParagraphSymbolProperties();
        }

        void RegisterParagraphSymbolProperties()
        {
            // These fifteen span properties are registered on this container as well; any span
            // property not listed here is not registered here.
            this.RegisterStyleProperty(paragraphSymbolProperties.fontFamilyProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.themeFontFamilyProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.fontStyleProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.fontWeightProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.fontSizeProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.foreColorProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.themeForeColorProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.underlineColorProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.themeUnderlineColorProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.underlineDecorationProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.highlightColorProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.baselineAlignmentProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.flowDirectionProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.strikethroughProperty);
            this.RegisterStyleProperty(paragraphSymbolProperties.tagProperty);
        }

        protected override void InitProperties()
        {
            // Each field is paired with its Paragraph definition; text alignment and list id use
            // derived property types.
            this.flowDirectionProperty = new StyleProperty<FlowDirection?, ParagraphProperties>(this, Paragraph.FlowDirectionProperty);
            this.textAlignmentProperty = new ParagraphTextAlignmentProperty(this, Paragraph.TextAlignmentProperty);
            this.spacingBeforeProperty = new StyleProperty<double?, ParagraphProperties>(this, Paragraph.SpacingBeforeProperty);
            this.automaticSpacingBeforeProperty = new StyleProperty<bool?, ParagraphProperties>(this, Paragraph.AutomaticSpacingBeforeProperty);
            this.spacingAfterProperty = new StyleProperty<double?, ParagraphProperties>(this, Paragraph.SpacingAfterProperty);
            this.automaticSpacingAfterProperty = new StyleProperty<bool?, ParagraphProperties>(this, Paragraph.AutomaticSpacingAfterProperty);
            this.leftIndentProperty = new StyleProperty<double?, ParagraphProperties>(this, Paragraph.LeftIndentProperty);
            this.rightIndentProperty = new StyleProperty<double?, ParagraphProperties>(this, Paragraph.RightIndentProperty);
            this.firstLineIndentProperty = new StyleProperty<double?, ParagraphProperties>(this, Paragraph.FirstLineIndentProperty);
            this.lineSpacingProperty = new StyleProperty<double?, ParagraphProperties>(this, Paragraph.LineSpacingProperty);
            this.lineSpacingTypeProperty = new StyleProperty<LineSpacingType?, ParagraphProperties>(this, Paragraph.LineSpacingTypeProperty);
            this.backgroundProperty = new StyleProperty<Color?, ParagraphProperties>(this, Paragraph.BackgroundProperty);
            this.themeBackgroundProperty = new StyleProperty<ThemeColorsEnum?, ParagraphProperties>(this, Paragraph.ThemeBackgroundProperty);
            this.themeFillShadeProperty = new StyleProperty<string, ParagraphProperties>(this, Paragraph.ThemeFillShadeProperty);
            this.themeFillTintProperty = new StyleProperty<string, ParagraphProperties>(this, Paragraph.ThemeFillTintProperty);
            this.listLevelProperty = new StyleProperty<int?, ParagraphProperties>(this, Paragraph.ListLevelProperty);
            this.listIdProperty = new ListIdProperty(this, Paragraph.ListIdProperty);
            this.outlineLevelProperty = new StyleProperty<int?, ParagraphProperties>(this, Paragraph.OutlineLevelProperty);
            this.keepLinesProperty = new StyleProperty<bool?, ParagraphProperties>(this, Paragraph.KeepLinesProperty);
            this.isLineBreakingRuleEnabledProperty = new StyleProperty<bool?, ParagraphProperties>(this, Paragraph.IsLineBreakingRuleEnabledProperty);
            // Assigned through the setter, which subscribes to the new collection's Changed event
            // and raises TabStopsChanged.
            this.TabStops = new TabStopCollection();
        }

        public override void CopyPropertiesFrom(DocumentElementPropertiesBase fromProperties)
        {
            // Runtime types must match exactly, so a null source, or one of a different or derived
            // type, is ignored without an error.
            if (fromProperties == null || fromProperties.GetType() != this.GetType())
            {
                return;
            }

            // The base copies the shared style properties first; tab stops and the paragraph
            // mark's properties are held in separate objects and are copied afterwards.
            base.CopyPropertiesFrom(fromProperties);

            ParagraphProperties properties = (ParagraphProperties)fromProperties;
            // The source's tab stops are passed to AddRangeCopy rather than having this container
            // share the source collection instance.
            this.TabStops.AddRangeCopy(properties.TabStops);

            // Copy paragraph symbol props
            this.CopyParagraphSymbolProperties(properties.ParagraphSymbolProperties);
        }

        internal void CopyParagraphSymbolProperties(DocumentElementPropertiesBase fromProperties)
        {
            // Uses the same exact-type guard, compared here against the paragraph mark's
            // SpanProperties type.
            if (fromProperties == null || fromProperties.GetType() != this.ParagraphSymbolProperties.GetType())
            {
                return;
            }

            this.ParagraphSymbolProperties.CopyPropertiesFrom(fromProperties);
            // StyleName is assigned separately after the property copy, so the mark also takes the
            // source mark's style name.
            this.ParagraphSymbolProperties.StyleName = fromProperties.StyleName;
        }

        internal override void SetDocumentElementOwner(DocumentElement owner)
        {
            base.SetDocumentElementOwner(owner);
            // paragraphSymbolProperties is assigned in the constructor bodies, which run after
            // base construction, so it can still be null if this override is reached earlier.
            if (this.paragraphSymbolProperties != null)
            {
                this.paragraphSymbolProperties.SetDocumentElementOwner(owner);
            }
        }

        internal override void SetStyleOwner(StyleDefinition owner)
        {
            base.SetStyleOwner(owner);
            if (this.paragraphSymbolProperties != null)
            {
                this.paragraphSymbolProperties.SetStyleOwner(owner);
            }
        }

        internal override bool IsEmpty
        {
            get
            {
                // For example, a container with no style values set but one tab stop is not empty.
                return base.IsEmpty && this.TabStops.Count == 0;
            }
        }

        protected override void ValidateStyleType(StyleDefinition value)
        {
            // A null style is accepted; any other style whose Type is not Paragraph throws
            // InvalidOperationException naming the rejected type.
            if (value != null && value.Type != StyleType.Paragraph)
            {
                throw new InvalidOperationException("Unsupported Style type for Paragraph: " + value.Type.ToString());
            }
        }

        protected override DocumentElementPropertiesBase CreateInstance()
        {
            // The new instance is given this container's owning document element.
            return new ParagraphProperties(this.OwnerDocumentElement);
        }

        #region TabStops

        [XamlCompositePropertySerializable]
        public TabStopCollection TabStops
        {
            get
            {
                return this.tabStops;
            }

            set
            {
                // Null is rejected; assigning the current collection again does nothing, so no
                // event is raised.
                Guard.ThrowExceptionIfNull(value, "value");

                if (this.tabStops != value)
                {
                    // The old collection is detached before the field changes, so its later edits
                    // no longer raise TabStopsChanged here. On the first assignment from
                    // InitProperties the old value is null, which the detach helper skips.
                    this.DetachFromTabStopCollectionEvents(this.tabStops);
                    this.tabStops = value;

                    // The new collection is told its owner before events are attached and
                    // TabStopsChanged is raised.
                    this.tabStops.SetOwner(this);
                    this.AttachToTabStopCollectionEvents(this.tabStops);

                    this.OnTabStopsChanged();
                }
            }
        }

        void AttachToTabStopCollectionEvents(TabStopCollection tabStops)
        {
            if (tabStops != null)
            {
                tabStops.Changed += new EventHandler(TabStops_Changed);
            }
        }

        void DetachFromTabStopCollectionEvents(TabStopCollection tabStops)
        {
            if (tabStops != null)
            {
                // A new delegate for the same method removes the existing subscription, because
                // delegate equality compares target and method.
                tabStops.Changed -= new EventHandler(TabStops_Changed);
            }
        }

        void TabStops_Changed(object sender, EventArgs e)
        {
            // Edits inside the collection and replacement of the whole collection raise the same
            // TabStopsChanged event.
            this.OnTabStopsChanged();
        }

        public event EventHandler TabStopsChanged;

        protected virtual void OnTabStopsChanged()
        {
            if (this.TabStopsChanged != null)
            {
                this.TabStopsChanged(this, EventArgs.Empty);
            }
        }

        #endregion
    }
}
