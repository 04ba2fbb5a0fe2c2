/*
 * Holds the document-level settings of a RadDocument or of a Default-type style: default page
 * size, margin and orientation for sections, default tab width, and the numbering format, first
 * number, restart rule and position of footnotes and endnotes. Each setting is a StyleProperty
 * field created in InitProperties against the matching static definition on RadDocument. The
 * accessors read through GetValueOrDefault and write through SetValue, so StyleProperty decides
 * between local, style, parent and default values. Style property changes reported to this
 * container are passed on to the paragraphs under the owning element.
 */
using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Only styles whose Type is Default pass ValidateStyleType, and CreateInstance builds the new
    /// instance against OwnerDocumentElement.
    /// </summary>
    public class DocumentProperties : DocumentElementPropertiesBase
    {        
        #region Constructors
        public DocumentProperties(StyleDefinition owner)
            : base(owner)
        {
        }

        public DocumentProperties(DocumentElement owner)
            : base(owner)
        {
        }

        #endregion

        /// <summary>
        /// These StyleProperty fields stay null until InitProperties assigns them, and every
        /// accessor below dereferences them. Being internal, they give the rest of the assembly the
        /// property objects themselves, with ValueSource, ClearValue and HasLocalValue.
        /// </summary>
        internal StyleProperty<Size?, DocumentProperties> sectionDefaultPageSizeProperty;
        internal StyleProperty<Telerik.WinForms.Documents.Layout.Padding?, DocumentProperties> sectionDefaultPageMarginProperty;
        internal StyleProperty<PageOrientation?, DocumentProperties> sectionDefaultPageOrientationProperty;

        internal Size SectionDefaultPageSize
        {
            // GetValueOrDefault swaps a null evaluated value for the definition's default, and
            // .Value then unwraps it. The getter therefore needs that default to be non-null, or
            // it throws InvalidOperationException. The setter stores a local value, which the
            // element path checks before style and parent values.
            get { return this.sectionDefaultPageSizeProperty.GetValueOrDefault().Value; }
            set { this.sectionDefaultPageSizeProperty.SetValue(value); }
        }

        internal Padding SectionDefaultPageMargin
        {
            get { return this.sectionDefaultPageMarginProperty.GetValueOrDefault().Value; }
            set { this.sectionDefaultPageMarginProperty.SetValue(value); }
        }

        internal PageOrientation SectionDefaultPageOrientation
        {
            get { return this.sectionDefaultPageOrientationProperty.GetValueOrDefault().Value; }
            set { this.sectionDefaultPageOrientationProperty.SetValue(value); }
        }

        /// <summary>
        /// Follows the same pattern as the section defaults: a nullable backing property, with the
        /// public getter relying on a non-null definition default.
        /// </summary>
        internal StyleProperty<double?, DocumentProperties> defaultTabWidthProperty;

        public double DefaultTabWidth
        {
            get { return this.defaultTabWidthProperty.GetValueOrDefault().Value; }
            set { this.defaultTabWidthProperty.SetValue(value); }
        }

        /// <summary>
        /// Footnote and endnote settings form two parallel groups of four: numbering format, first
        /// number, restart type and position. Each group is read and written independently of the
        /// other.
        /// </summary>
        internal StyleProperty<Telerik.WinForms.Documents.Lists.ListNumberingFormat?, DocumentProperties> footnotesNumberingFormatProperty;
        internal StyleProperty<int?, DocumentProperties> footnotesFirstNumberProperty;
        internal StyleProperty<Telerik.WinForms.Documents.Model.Notes.NumberingRestartType?, DocumentProperties>
            footnotesNumberingRestartTypeProperty;
        internal StyleProperty<Telerik.WinForms.Documents.Model.Notes.FootnotesPosition?, DocumentProperties> footnotesPositionProperty;
        internal StyleProperty<Telerik.WinForms.Documents.Lists.ListNumberingFormat?, DocumentProperties> endnotesNumberingFormatProperty;
        internal StyleProperty<int?, DocumentProperties> endnotesFirstNumberProperty;
        internal StyleProperty<Telerik.WinForms.Documents.Model.Notes.NumberingRestartType?, DocumentProperties>
            endnotesNumberingRestartTypeProperty;
        internal StyleProperty<Telerik.WinForms.Documents.Model.Notes.EndnotesPosition?, DocumentProperties> endnotesPositionProperty;

        public ListNumberingFormat FootnotesNumberingFormat
        {
            get { return this.footnotesNumberingFormatProperty.GetValueOrDefault().Value; }
            set { this.footnotesNumberingFormatProperty.SetValue(value); }
        }

        public int FootnotesFirstNumber
        {
            get { return this.footnotesFirstNumberProperty.GetValueOrDefault().Value; }
            set { this.footnotesFirstNumberProperty.SetValue(value); }
        }

        public NumberingRestartType FootnotesNumberingRestartType
        {
            get { return this.footnotesNumberingRestartTypeProperty.GetValueOrDefault().Value; }
            set { this.footnotesNumberingRestartTypeProperty.SetValue(value); }
        }

        public FootnotesPosition FootnotesPosition
        {
            get { return this.footnotesPositionProperty.GetValueOrDefault().Value; }
            set { this.footnotesPositionProperty.SetValue(value); }
        }

        public ListNumberingFormat EndnotesNumberingFormat
        {
            get { return this.endnotesNumberingFormatProperty.GetValueOrDefault().Value; }
            set { this.endnotesNumberingFormatProperty.SetValue(value); }
        }

        public int EndnotesFirstNumber
        {
            get { return this.endnotesFirstNumberProperty.GetValueOrDefault().Value; }
            set { this.endnotesFirstNumberProperty.SetValue(value); }
        }

        public NumberingRestartType EndnotesNumberingRestartType
        {
            get { return this.endnotesNumberingRestartTypeProperty.GetValueOrDefault().Value; }
            set { this.endnotesNumberingRestartTypeProperty.SetValue(value); }
        }

        public EndnotesPosition EndnotesPosition
        {
            get { return this.endnotesPositionProperty.GetValueOrDefault().Value; }
            set { this.endnotesPositionProperty.SetValue(value); }
        }

        /// <summary>
        /// Creates one StyleProperty per setting, pairing this container with the static definition
        /// on RadDocument. Each StyleProperty constructor registers itself with this container
        /// through RegisterStyleProperty. Each property starts with source Default and an invalid
        /// cache, so its first read evaluates it.
        /// </summary>
        protected override void InitProperties()
        {
            this.defaultTabWidthProperty = new StyleProperty<double?, DocumentProperties>(this, RadDocument.DefaultTabWidthProperty);
            this.sectionDefaultPageSizeProperty = new StyleProperty<Size?, DocumentProperties>(this, RadDocument.SectionDefaultPageSizeProperty);
            this.sectionDefaultPageMarginProperty = new StyleProperty<Telerik.WinForms.Documents.Layout.Padding?, DocumentProperties>(this, RadDocument.SectionDefaultPageMarginProperty);
            this.sectionDefaultPageOrientationProperty = new StyleProperty<PageOrientation?, DocumentProperties>(this, RadDocument.SectionDefaultPageOrientationProperty);
            this.footnotesNumberingFormatProperty = new StyleProperty<Telerik.WinForms.Documents.Lists.ListNumberingFormat?, DocumentProperties>(this, RadDocument.FootnotesNumberingFormatProperty);
            this.footnotesFirstNumberProperty = new StyleProperty<int?, DocumentProperties>(this, RadDocument.FootnotesFirstNumberProperty);
            this.footnotesNumberingRestartTypeProperty = new StyleProperty<Telerik.WinForms.Documents.Model.Notes.NumberingRestartType?,
                DocumentProperties>(this, RadDocument.FootnotesNumberingRestartTypeProperty);
            this.footnotesPositionProperty = new StyleProperty<Telerik.WinForms.Documents.Model.Notes.FootnotesPosition?,
                DocumentProperties>(this, RadDocument.FootnotesPositionProperty);
            this.endnotesNumberingFormatProperty = new StyleProperty<Telerik.WinForms.Documents.Lists.ListNumberingFormat?, DocumentProperties>(this, RadDocument.EndnotesNumberingFormatProperty);
            this.endnotesFirstNumberProperty = new StyleProperty<int?, DocumentProperties>(this, RadDocument.EndnotesFirstNumberProperty);
            this.endnotesNumberingRestartTypeProperty = new StyleProperty<Telerik.WinForms.Documents.Model.Notes.NumberingRestartType?,
                DocumentProperties>(this, RadDocument.EndnotesNumberingRestartTypeProperty);
            this.endnotesPositionProperty = new StyleProperty<Telerik.WinForms.Documents.Model.Notes.EndnotesPosition?,
                DocumentProperties>(this, RadDocument.EndnotesPositionProperty);
        }

        /// <summary>
        /// A null style throws through Guard with the name Style.
        /// </summary>
        protected override void ValidateStyleType(StyleDefinition value)
        {
            Guard.ThrowExceptionIfNull(value, "Style");

            // Any Type other than StyleType.Default throws InvalidOperationException with that
            // type in the message, so no other kind of style is accepted for a document.
            if (value.Type != StyleType.Default)
            {
                throw new InvalidOperationException("Unsupported Style type for RadDocument: " + value.Type);
            }
        }

        protected override void OnStylePropertyChangedOverride(StylePropertyChangeEventArgs args)
        {
            // When IsOriginalProperties is true nothing is forwarded. Otherwise each Paragraph
            // that OwnerDocumentElement.EnumerateChildrenOfType yields gets the same args through
            // its IElementWithStyle.StylePropertyChanged, with the paragraph passed as the
            // element. This lets paragraph properties see style changes made at document level.
            if (!this.IsOriginalProperties)
            {
                foreach (var paragraph in this.OwnerDocumentElement.EnumerateChildrenOfType<Paragraph>())
                {
                    ((IElementWithStyle)paragraph.Properties).StylePropertyChanged(paragraph, args);
                }
            }
        }

        /// <summary>
        /// The copy is bound to OwnerDocumentElement, not to a style, even when this instance
        /// belongs to a StyleDefinition.
        /// </summary>
        protected override DocumentElementPropertiesBase CreateInstance()
        {
            return new DocumentProperties(this.OwnerDocumentElement);
        }
    }
}
