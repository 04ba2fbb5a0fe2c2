/*
 * SectionProperties holds the page and note-numbering settings of a document section as style
 * properties. Each public accessor reads or writes one StyleProperty field and unwraps its
 * nullable result. InitProperties creates those fields. The page size, margin and orientation
 * fields and the six footnote and endnote fields are SectionCustomStyleProperty instances, which
 * also take a RadDocument property and a lambda that reads that value from a document.
 * ActualPageMargin and ActualPageSize map between the stored page values and the rotated values
 * using PageOrientation as it stands at each call. The HasDifferentFirstPageHeaderFooter setter
 * tells the owning Section when the flag changes.
 */
using System.Runtime.CompilerServices;
using Telerik.WinControls.Data;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model.Notes;
using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
    public class SectionProperties : DocumentElementPropertiesBase
    {
        /// <summary>
        /// Backing style properties, one per public accessor. None is assigned in a constructor
        /// shown here; InitProperties creates every one of them.
        /// </summary>
        internal StyleProperty<Size?, SectionProperties> pageSizeProperty;
        internal StyleProperty<Padding?, SectionProperties> pageMarginProperty;
        internal StyleProperty<PageOrientation?, SectionProperties> pageOrientationProperty;
        internal StyleProperty<SectionBreakType?, SectionProperties> previousSectionBreakTypeProperty;
        internal StyleProperty<ListNumberingFormat?, SectionProperties> footnotesNumberingFormatProperty;
        internal StyleProperty<int?, SectionProperties> footnotesFirstNumberProperty;
        internal StyleProperty<NumberingRestartType?, SectionProperties> footnotesNumberingRestartTypeProperty;
        internal StyleProperty<ListNumberingFormat?, SectionProperties> endnotesNumberingFormatProperty;
        internal StyleProperty<int?, SectionProperties> endnotesFirstNumberProperty;
        internal StyleProperty<NumberingRestartType?, SectionProperties> endnotesNumberingRestartTypeProperty;
        internal StyleProperty<int?, SectionProperties> headerTopMarginProperty;
        internal StyleProperty<int?, SectionProperties> footerBottomMarginProperty;
        internal StyleProperty<bool?, SectionProperties> hasDifferentFirstPageHeaderFooterProperty;

        /// <summary>
        /// Gets or sets the page <see cref="Telerik.WinControls.RichTextEditor.UI.Size"/> of the current section.
        /// </summary>
        [XamlSerializable]
        public Size PageSize
        {
            get
            {
                // GetValueOrDefault returns a nullable. Calling Value on it throws
                // InvalidOperationException if no value resolves, so this getter and the similar
                // getters below need a non-null local or default value.
                Size? value = this.pageSizeProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                // The non-nullable Size converts implicitly to Size?, so the stored value is never
                // null when it comes from this setter.
                this.pageSizeProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets the page <see cref="Padding"/> of the current section.
        /// </summary>
        [XamlSerializable]
        public Padding PageMargin
        {
            get
            {
                Padding? value = this.pageMarginProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.pageMarginProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets the page <see cref="PageOrientation"/> of the current section.
        /// </summary>
        [XamlSerializable]
        public PageOrientation PageOrientation
        {
            get
            {
                PageOrientation? value = this.pageOrientationProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.pageOrientationProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets the type of the <see cref="SectionBreakType">section-break</see> which defines the current section at its last block.
        /// </summary>
        [XamlSerializable]
        public SectionBreakType PreviousSectionBreakType
        {
            // PreviousSectionBreakType uses a plain StyleProperty, so InitProperties gives it no
            // document-level fallback lambda.
            get 
            {
                SectionBreakType? value = this.previousSectionBreakTypeProperty.GetValueOrDefault();
                return value.Value; 
            }
            set 
            {
                this.previousSectionBreakTypeProperty.SetValue(value); 
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="ListNumberingFormat"/> in the section.
        /// </summary>
        [XamlSerializable]
        public ListNumberingFormat FootnotesNumberingFormat
        {
            get
            {
                ListNumberingFormat? value = this.footnotesNumberingFormatProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.footnotesNumberingFormatProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets the number from which to start numbering the footnotes in the section.
        /// </summary>
        [XamlSerializable]
        public int FootnotesFirstNumber
        {
            get
            {
                // A value of zero or a negative number is passed through unchanged; this accessor
                // does no range check.
                int? value = this.footnotesFirstNumberProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.footnotesFirstNumberProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="NumberingRestartType"/> of the footnotes in the section.
        /// </summary>
        [XamlSerializable]
        public NumberingRestartType FootnotesNumberingRestartType
        {
            get
            {
                NumberingRestartType? value = this.footnotesNumberingRestartTypeProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.footnotesNumberingRestartTypeProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="ListNumberingFormat"/> of the endnotes in the section.
        /// </summary>
        [XamlSerializable]
        public ListNumberingFormat EndnotesNumberingFormat
        {
            get
            {
                ListNumberingFormat? value = this.endnotesNumberingFormatProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.endnotesNumberingFormatProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets the number from which to start numbering the endnotes in the section.
        /// </summary>
        [XamlSerializable]
        public int EndnotesFirstNumber
        {
            get
            {
                int? value = this.endnotesFirstNumberProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.endnotesFirstNumberProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets the <see cref="NumberingRestartType"/> of the endnotes in the section.
        /// </summary>
        [XamlSerializable]
        public NumberingRestartType EndnotesNumberingRestartType
        {
            get
            {
                NumberingRestartType? value = this.endnotesNumberingRestartTypeProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.endnotesNumberingRestartTypeProperty.SetValue(value);
            }
        }

       /// <summary>
        /// Gets or sets a value indicating the distance of the header from the top edge of the page. The value is represented in points.
       /// </summary>
        [XamlSerializable]
        public int HeaderTopMargin
        {
            // HeaderTopMargin and FooterBottomMargin are whole points held as int?, and they have
            // no document fallback in InitProperties.
            get
            {
                int? value = this.headerTopMarginProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.headerTopMarginProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating the distance of the footer from the bottom of the page. The value is represented in points.
        /// </summary>
        [XamlSerializable]
        public int FooterBottomMargin
        {
            get
            {
                int? value = this.footerBottomMarginProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                this.footerBottomMarginProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the section has different headers or footers on its first page.
        /// </summary> 
        [XamlSerializable]
        public bool HasDifferentFirstPageHeaderFooter
        {
            get
            {
                bool? value = this.hasDifferentFirstPageHeaderFooterProperty.GetValueOrDefault();
                return value.Value;
            }
            set
            {
                // The old effective value is read before SetValue, because afterwards the getter
                // would return the new one and the change test below would always see equal
                // values.
                bool oldValue = this.HasDifferentFirstPageHeaderFooter;
                this.hasDifferentFirstPageHeaderFooterProperty.SetValue(value);

                // The owner may be a style or not a Section at all; the as cast then yields null
                // and no notification is sent.
                Section section = this.OwnerDocumentElement as Section;
                // Three conditions must all hold before notifying: the flag actually changed, the
                // owner is a Section, and these are not the original properties. Setting the same
                // value twice therefore triggers DoOnHeadersFootersChanged only once.
                if (value != oldValue && section != null && !this.IsOriginalProperties)
                {
                    section.DoOnHeadersFootersChanged();
                }
            }
        }

        /// <summary>
        /// Gets the properties indicating the distance from the four corners of the page to the corresponding page corner.
        /// </summary>
        public Padding ActualPageMargin
        {
            get 
            { 
                Padding value = this.PageMargin;
                // Rotates the stored margins by orientation. Every case builds Padding in the same
                // Left, Top, Right, Bottom order that the Rotate0 case uses to rebuild the
                // original. Example: stored (10, 20, 30, 40) under Rotate90 yields (40, 10, 20,
                // 30).
                switch (this.PageOrientation)
                {
                    case PageOrientation.Rotate0:
                        return new Padding(value.Left, value.Top, value.Right, value.Bottom);
                    case PageOrientation.Rotate90:
                        return new Padding(value.Bottom, value.Left, value.Top, value.Right);
                    case PageOrientation.Rotate180:
                        return new Padding(value.Right, value.Bottom, value.Left, value.Top);
                    case PageOrientation.Rotate270:
                        return new Padding(value.Top, value.Right, value.Bottom, value.Left);
                    default:
                        // Any orientation value outside the four rotations throws, in both the
                        // getter and the setter.
                        throw new NotImplementedException();
                }
            }
            set
            {
                // Each case is the inverse of the matching getter case, so writing a value and
                // reading it back under the same orientation returns it. Example under Rotate90:
                // setting (40, 10, 20, 30) stores (10, 20, 30, 40), and reading gives (40, 10, 20,
                // 30) again.
                switch (this.PageOrientation)
                {
                    case PageOrientation.Rotate0:
                        // Assigning through PageMargin rather than the field keeps all writes on
                        // the one SetValue path.
                        this.PageMargin = new Padding(value.Left, value.Top, value.Right, value.Bottom);
                        break;
                    case PageOrientation.Rotate90:
                        this.PageMargin = new Padding(value.Top, value.Right, value.Bottom, value.Left);
                        break;
                    case PageOrientation.Rotate180:
                        // A 180-degree rotation is its own inverse, so this line matches the
                        // getter's Rotate180 case.
                        this.PageMargin = new Padding(value.Right, value.Bottom, value.Left, value.Top); 
                        break;
                    case PageOrientation.Rotate270:
                        this.PageMargin = new Padding(value.Bottom, value.Left, value.Top, value.Right);
                        break;
                    default:
                        throw new NotImplementedException();
                }
            }
        }

        /// <summary>
        /// Gets the properties size of the current page.
        /// </summary>
        internal SizeF ActualPageSize
        {
            get
            {
                // Quarter turns swap width and height, and half turns leave them as they are.
                // Example: a stored 816 by 1056 page under Rotate90 reports 816 as the height and
                // 1056 as the width.
                switch (this.PageOrientation)
                {
                    case PageOrientation.Rotate0:
                    case PageOrientation.Rotate180:
                        // A new Size is built from PageSize before ToSizeF is called on it.
                        return new Size(this.PageSize.Width, this.PageSize.Height).ToSizeF();
                    case PageOrientation.Rotate90:
                    case PageOrientation.Rotate270:
                        return new Size(this.PageSize.Height, this.PageSize.Width).ToSizeF();
                    default:
                        throw new NotImplementedException();
                }
            }
            set
            {
                // The setter is the inverse of the getter. For 90 and 270 it swaps the SizeF
                // components into a Size directly, while for 0 and 180 it converts with ToSize.
                switch (this.PageOrientation)
                {
                    case PageOrientation.Rotate0:
                    case PageOrientation.Rotate180:
                        this.PageSize = value.ToSize();
                        break;
                    case PageOrientation.Rotate90:
                    case PageOrientation.Rotate270:
                        this.PageSize = new Size(value.Height, value.Width);
                        break;
                    default:
                        throw new NotImplementedException();
                }
            }
        }

        /// <summary>
        /// Constructor for properties owned by a style definition.
        /// </summary>
        public SectionProperties(StyleDefinition owner) : base(owner)
        { 
        }

        /// <summary>
        /// Constructor for properties owned by a document element. The
        /// HasDifferentFirstPageHeaderFooter setter notifies only when that element is a Section.
        /// </summary>
        public SectionProperties(DocumentElement owner) : base(owner)
        {
        }

        /// <summary>
        /// Constructor with no owner. With no owner, the HasDifferentFirstPageHeaderFooter setter
        /// never notifies.
        /// </summary>
        public SectionProperties() : base()
        {
        }

        protected override void InitProperties()
        {
            // These four properties use plain StyleProperty and take only the Section property,
            // with no RadDocument counterpart.
            this.previousSectionBreakTypeProperty = new StyleProperty<SectionBreakType?, SectionProperties>(this, Section.PreviousSectionBreakTypeProperty);
            this.headerTopMarginProperty = new StyleProperty<int?, SectionProperties>(this, Section.HeaderTopMarginProperty);
            this.footerBottomMarginProperty = new StyleProperty<int?, SectionProperties>(this, Section.FooterBottomMarginProperty);
            this.hasDifferentFirstPageHeaderFooterProperty = new StyleProperty<bool?, SectionProperties>(this, Section.HasDifferentFirstPageHeaderFooterProperty);
            // Each of these three passes a lambda that wraps the document's SectionDefault value
            // in a nullable, so the lambda itself never returns null.
            this.pageSizeProperty = new SectionCustomStyleProperty<Size?>(this, Section.PageSizeProperty, RadDocument.SectionDefaultPageSizeProperty, (d) => new Size?(d.SectionDefaultPageSize));
            this.pageMarginProperty = new SectionCustomStyleProperty<Padding?>(this, Section.PageMarginProperty, RadDocument.SectionDefaultPageMarginProperty, (d) => new Padding?(d.SectionDefaultPageMargin));
            this.pageOrientationProperty = new SectionCustomStyleProperty<PageOrientation?>(this, Section.PageOrientationProperty, RadDocument.SectionDefaultPageOrientationProperty, (d) => new PageOrientation?(d.SectionDefaultPageOrientation));
            // Each note lambda reads the document's local value and converts it with as. The
            // result is null when the document has no local value or holds an object of another
            // type, and then the public getter's Value call throws unless something else supplies
            // a value.
            this.footnotesNumberingFormatProperty = new SectionCustomStyleProperty<ListNumberingFormat?>(this, Section.FootnotesNumberingFormatProperty, RadDocument.FootnotesNumberingFormatProperty, (d) => d.Properties.GetLocalPropertyValue(RadDocument.FootnotesNumberingFormatProperty) as ListNumberingFormat?);
            this.footnotesFirstNumberProperty = new SectionCustomStyleProperty<int?>(this, Section.FootnotesFirstNumberProperty, RadDocument.FootnotesFirstNumberProperty, (d) => d.Properties.GetLocalPropertyValue(RadDocument.FootnotesFirstNumberProperty) as int?);
            this.footnotesNumberingRestartTypeProperty = new SectionCustomStyleProperty<NumberingRestartType?>(this, Section.FootnotesNumberingRestartTypeProperty, RadDocument.FootnotesNumberingRestartTypeProperty, (d) => d.Properties.GetLocalPropertyValue(RadDocument.FootnotesNumberingRestartTypeProperty) as NumberingRestartType?);
            this.endnotesNumberingFormatProperty = new SectionCustomStyleProperty<ListNumberingFormat?>(this, Section.EndnotesNumberingFormatProperty, RadDocument.EndnotesNumberingFormatProperty, (d) => d.Properties.GetLocalPropertyValue(RadDocument.EndnotesNumberingFormatProperty) as ListNumberingFormat?);
            this.endnotesFirstNumberProperty = new SectionCustomStyleProperty<int?>(this, Section.EndnotesFirstNumberProperty, RadDocument.EndnotesFirstNumberProperty, (d) => d.Properties.GetLocalPropertyValue(RadDocument.EndnotesFirstNumberProperty) as int?);
            this.endnotesNumberingRestartTypeProperty = new SectionCustomStyleProperty<NumberingRestartType?>(this, Section.EndnotesNumberingRestartTypeProperty, RadDocument.EndnotesNumberingRestartTypeProperty, (d) => d.Properties.GetLocalPropertyValue(RadDocument.EndnotesNumberingRestartTypeProperty) as NumberingRestartType?);
        }

        protected override DocumentElementPropertiesBase CreateInstance()
        {
            // Creates an empty instance tied to the same owner element. Nothing is copied in this
            // method, so any property values must be transferred by whatever calls it.
            return new SectionProperties(this.OwnerDocumentElement);
        }
    }
}
