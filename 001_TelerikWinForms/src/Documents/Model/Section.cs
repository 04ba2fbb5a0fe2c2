/*
 * Models one section of a rich-text document: a block container that owns page setup, note
 * numbering and header/footer settings, and that keeps the header and footer bodies tied to the
 * document it sits in. Page, note and margin values live in a SectionProperties object and are
 * exposed through wrapper properties, while matching static style property definitions supply
 * their names and defaults. Headers and footers come in first, default and even variants, and a
 * variant flagged as linked to previous is resolved by walking back through preceding sibling
 * sections, both when reading and when writing. Changes to the header or footer containers, the
 * first page number or the section's parent all go through DoOnHeadersFootersChanged. That method
 * rebinds the header/footer bodies to the root document, pushes protection settings to them,
 * invalidates layout when no measure pass is running and raises notifications that ripple on to
 * following sections that have links.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model
{
	[System.Windows.Markup.ContentProperty("Blocks")]
    public class Section : BlockContainerBase, IContainChildDocument
    {
        /// <summary>The section's headers and footers of every kind (first page, default, even), some may be null.</summary>
        internal System.Collections.Generic.IEnumerable<HeaderFooterBase> AllHeadersFooters
        {
            get
            {
                // Yields all six slots in a fixed order, headers before footers and First,
                // Default, Even within each, without skipping nulls, so callers must check each
                // item themselves.
                yield return this.Headers.First;
                yield return this.Headers.Default;
                yield return this.Headers.Even;
                yield return this.Footers.First;
                yield return this.Footers.Default;
                yield return this.Footers.Even;
            }
        }

        /// <summary>
        /// Cached type object for Section, shared by every instance.
        /// </summary>
        internal static readonly Type SectionType = typeof(Section);
		
        private Headers headers;
        private Footers footers;
        private int? firstPageNumber;
        /// <summary>
        /// Root document whose ProtectionSettingsChanged event this section is currently subscribed
        /// to; it is kept so the handler can be removed from the same document when the section
        /// moves.
        /// </summary>
        private RadDocument previousParentDocument;
        /// <summary>
        /// Backing store for every page, note, margin and first-page flag wrapper below; it is
        /// created in the constructor with this section as its owner and is never replaced.
        /// </summary>
        private readonly SectionProperties properties;

        private readonly List<DocumentStyleRepositorySynchronizer> headerFooterStyleSynchronizers = new List<DocumentStyleRepositorySynchronizer>();
        
        /// <summary>
        /// Returns the actual page margin of this 
        /// section. 
        /// </summary>
        public Padding ActualPageMargin
        {
            get
            {
                // Delegates to the properties object, as do all the page, note and margin
                // properties in this class, so the section keeps no separate copy of these values.
                return this.properties.ActualPageMargin;
            }
            set
            {
                this.properties.ActualPageMargin = value;
            }
        }

        internal SizeF ActualPageSize 
        {
            get
            {
                return this.properties.ActualPageSize;
            }
            set
            {
                this.properties.ActualPageSize = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this section is empty.
        /// Section is empty if it contains no blocks or a single empty paragraph (paragraph, containing no inlines).
        /// </summary>
        public bool IsEmpty
        {
            get
            {
               // A section with no children at all counts as empty.
               if (this.Children.IsEmpty)
               {
                    return true;
               }

               // The first block is cast with as, so a non-paragraph first block (a table, for
               // example) gives null and the section is reported as not empty.
               Paragraph firstChild = this.Blocks.First as Paragraph;
                
               // Empty only if there is exactly one paragraph; a second sibling block makes the
               // section non-empty even when both paragraphs are blank.
               if (firstChild == null || firstChild.NextSibling != null)
               {
                   return false;
               }

               return firstChild.IsEmpty;
            }
        }

        /// <summary>
        /// Gets or sets header elements for each section type of the current <see cref="Section"/>.
        /// </summary>
        [XamlCompositePropertySerializable]
        public Headers Headers
        {
            get
            {
                return this.headers;
            }
            set
            {
                // A null container is rejected because the link lookups and
                // HasLinkedHeadersFooters dereference Headers.First, Headers.Default and
                // Headers.Even directly.
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                // Assigning the same instance again is a no-op, so no event handlers are doubled
                // and no change notification is raised.
                if (this.headers != value)
                {
                    // The old container is detached before the new one is attached, so the section
                    // listens to exactly one Headers object; the old container's later changes no
                    // longer reach this section.
                    this.DetachFromHeadersFootersEvents(this.headers);
                    this.headers = value;
                    this.AttachToHeadersFootersEvents(this.headers);
                    // Runs after the new container is wired, so rebinding of bodies and layout
                    // invalidation see the new headers.
                    this.DoOnHeadersFootersChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets footer elements for each section type of the current <see cref="Section"/>.
        /// </summary>
        [XamlCompositePropertySerializable]
        public Footers Footers
        {
            get
            {
                return this.footers;
            }
            set
            {
                // Same contract as the Headers setter: null is rejected, reassigning the same
                // instance does nothing, and a real swap detaches, attaches and then notifies.
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                if (this.footers != value)
                {
                    this.DetachFromHeadersFootersEvents(this.footers);
                    this.footers = value;
                    this.AttachToHeadersFootersEvents(this.footers);
                    this.DoOnHeadersFootersChanged();
                }
            }
        }

        [XamlSerializable(null)]
        public int? FirstPageNumber
        {
            get
            {
                return this.firstPageNumber;
            }
            set
            {
                // A null value compares as false here through lifted comparison, so null (no
                // explicit start number) is accepted; 0 and above are accepted, and -1 throws.
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException("value");
                }

                // Only a real change triggers the update, because page numbers shown in headers
                // and footers depend on this value.
                if (this.firstPageNumber != value)
                {
                    this.firstPageNumber = value;
                    this.DoOnHeadersFootersChanged();
                }
            }
        }

        /// <summary>
        /// Gets the section number. The section number is 1-based.
        /// </summary>
        public int Number
        {
            get
            {
                // ChildIndex is 0-based within the parent, so the first section has index 0 and
                // reports number 1.
                return this.ChildIndex + 1;
            }
        }

        internal override DocumentElementPropertiesBase Properties
        {
            get
            {
                return this.properties;
            }
        }

        #region Headers and Footers properties

        private bool HasLinkedHeadersFooters
        {
            get
            {
                // True if any of the six variants is linked, not only a specific one;
                // RaiseOnHeadersFootersChanged uses this to decide whether change notifications
                // must continue to the next section.
                return
                    this.Headers.First.IsLinkedToPrevious ||
                    this.Headers.Default.IsLinkedToPrevious ||
                    this.Headers.Even.IsLinkedToPrevious ||
                    this.Footers.First.IsLinkedToPrevious ||
                    this.Footers.Default.IsLinkedToPrevious ||
                    this.Footers.Even.IsLinkedToPrevious;
            }
        }

        [XamlSerializable(false)]
        public bool HasDifferentFirstPageHeaderFooter
        {
            get
            {
                // Stored in the properties object; GetHeaderFooterTypeByPageNumber reads it to
                // decide whether the section's first page uses the First variant.
                return this.properties.HasDifferentFirstPageHeaderFooter;
            }
            set
            {
                this.properties.HasDifferentFirstPageHeaderFooter = value;
            }
        }

        #endregion

        #region Page properties

        [XamlSerializable]
        public SectionBreakType PreviousSectionBreakType
        {
            get
            {
                // Describes the break that separates this section from the one before it; the
                // style definition below sets NextPage as its default.
                return this.properties.PreviousSectionBreakType;
            }
            set
            {
                this.properties.PreviousSectionBreakType = value;
            }
        }

        [XamlSerializable]
        public Size PageSize
        {
            get
            {
                // PageSize, PageMargin and PageOrientation are the values as set; ActualPageSize
                // and ActualPageMargin above are separate values held in the same properties
                // object.
                return this.properties.PageSize;
            }
            set
            {
                this.properties.PageSize = value;
            }
        }

        [XamlSerializable]
        public Padding PageMargin
        {
            get
            {
                return this.properties.PageMargin;
            }
            set
            {
                this.properties.PageMargin = value;
            }
        }

        [XamlSerializable(PageOrientation.Rotate0)]
        public PageOrientation PageOrientation
        {
            get
            {
                return this.properties.PageOrientation;
            }
            set
            {
                this.properties.PageOrientation = value;
            }
        }
        #endregion

        #region Notes properties

        [XamlSerializable(Lists.ListNumberingFormat.Decimal)]
        public Lists.ListNumberingFormat FootnotesNumberingFormat
        {
            get
            {
                // The XamlSerializable default here (Decimal) matches the default of
                // FootnotesNumberingFormatProperty, so a value equal to that default is described
                // by the same constant in both places.
                return this.properties.FootnotesNumberingFormat;
            }
            set
            {
                this.properties.FootnotesNumberingFormat = value;
            }
        }

        [XamlSerializable(1)]
        public int FootnotesFirstNumber
        {
            get
            {
                // Starting number for footnotes in this section; its default of 1 matches
                // FootnotesFirstNumberProperty.
                return this.properties.FootnotesFirstNumber;
            }
            set
            {
                this.properties.FootnotesFirstNumber = value;
            }
        }

        [XamlSerializable(NumberingRestartType.Continuous)]
        public NumberingRestartType FootnotesNumberingRestartType
        {
            get
            {
                return this.properties.FootnotesNumberingRestartType;
            }
            set
            {
                this.properties.FootnotesNumberingRestartType = value;
            }
        }

        [XamlSerializable(Lists.ListNumberingFormat.LowerRoman)]
        public Lists.ListNumberingFormat EndnotesNumberingFormat
        {
            get
            {
                // Endnotes default to lower-case Roman numbering, unlike footnotes, which default
                // to decimal.
                return this.properties.EndnotesNumberingFormat;
            }
            set
            {
                this.properties.EndnotesNumberingFormat = value;
            }
        }

        [XamlSerializable(1)]
        public int EndnotesFirstNumber
        {
            get
            {
                return this.properties.EndnotesFirstNumber;
            }
            set
            {
                this.properties.EndnotesFirstNumber = value;
            }
        }

        [XamlSerializable(NumberingRestartType.Continuous)]
        public NumberingRestartType EndnotesNumberingRestartType
        {
            get
            {
                return this.properties.EndnotesNumberingRestartType;
            }
            set
            {
                this.properties.EndnotesNumberingRestartType = value;
            }
        }

        #endregion

        #region Page vertical margins

        [XamlSerializable(48)]
        public int HeaderTopMargin
        {
            get
            {
                // Distance from the top page edge to the header; GetHeaderHeight adds it to the
                // header content height, and its default of 48 matches HeaderTopMarginProperty.
                return this.properties.HeaderTopMargin;
            }
            set
            {
                this.properties.HeaderTopMargin = value;
            }
        }

        [XamlSerializable(48)]
        public int FooterBottomMargin
        {
            get
            {
                // Distance from the bottom page edge to the footer; GetFooterHeight adds it to the
                // footer content height.
                return this.properties.FooterBottomMargin;
            }
            set
            {
                this.properties.FooterBottomMargin = value;
            }
        }

        #endregion

        public Section()
        {
            // The properties object must exist before anything else, since every wrapper property
            // reads from it.
            this.properties = new SectionProperties(this);
            // Assigning through the setters, not the fields, subscribes the section to the
            // containers' Changed events and runs the change handling. Headers is set before
            // Footers, so during the Headers assignment the footers field is still null.
            this.Headers = new Headers();
            this.Footers = new Footers();
        }

        /// <summary>
        /// Chains to the default constructor so the properties object and empty header/footer
        /// containers exist before the values of the original section are copied over them.
        /// </summary>
        public Section(Section originalSection)
            : this()
        {
            this.CopyPropertiesFrom(originalSection);
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            // Gives the base class a blank Section of the same type to fill when it clones
            // elements.
            return new Section();
        }

        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            // Each section gets its own SectionLayoutBox; GetHeaderFooterTypeByPageNumber later
            // casts FirstLayoutBox back to that type to read the section's first page number.
            return new SectionLayoutBox(this, documentCollection);
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            // The cast assumes fromElement is a Section; any other element type throws
            // InvalidCastException.
            Section originalSection = (Section)fromElement;
            this.FirstPageNumber = originalSection.FirstPageNumber;
            // Headers and footers are deep-copied so the new section owns its own containers and
            // edits to one section's headers do not show up in the other; each assignment goes
            // through the setter and raises the change handling.
            this.Footers = (Footers)originalSection.Footers.CreateDeepCopy();
            this.HasDifferentFirstPageHeaderFooter = originalSection.HasDifferentFirstPageHeaderFooter;
            this.Headers = (Headers)originalSection.Headers.CreateDeepCopy();
            // Copies the remaining section-level values held in the properties object, such as
            // page size, margins and note numbering.
            this.Properties.CopyPropertiesFrom(fromElement.Properties);
        }

        internal static bool SectionPropertiesEqual(Section section1, Section section2)
        {
            if (ReferenceEquals(section1, section2))
            {
                return true;
            }
            if (section1 == null || section2 == null)
            {
                return false;
            }
            return (section1.PageMargin == section2.PageMargin);            
        }

        internal IEnumerable<RadDocument> GetAllHeaderFooterDocuments()
        {
            // Only slots that exist are considered, and a slot whose Body is null is still
            // filtered out in the loop below; header bodies are yielded before footer bodies.
            IEnumerable<RadDocument> headersAndDocuments = this.Headers.GetAllNotNullHeadersFooters().Select(x => x.Body);
            foreach (var d in headersAndDocuments)
            {
                if (d == null)
                {
                    continue;
                }
                // Iteration is deferred, so the set of bodies reflects the containers at the
                // moment the caller enumerates, not when the method was called.
                yield return d;
            }

            IEnumerable<RadDocument> footerAndDocuments = this.Footers.GetAllNotNullHeadersFooters().Select(x => x.Body);
            foreach (var d in footerAndDocuments)
            {
                if (d == null)
                {
                    continue;
                }
                yield return d;
            }
        }
        
        #region Header and Footer update mechanism

        private void AttachToHeadersFootersEvents<T>(HeadersFootersBase<T> headersFooters)
            where T : HeaderFooterBase, new ()
        {
            // The null check covers the first assignment in the constructor, when the old
            // container field is still null.
            if (headersFooters != null)
            {
                headersFooters.Changed += this.HeadersFooters_Changed;
            }
        }

        private void DetachFromHeadersFootersEvents<T>(HeadersFootersBase<T> headersFooters)
            where T : HeaderFooterBase, new()
        {
            if (headersFooters != null)
            {
                headersFooters.Changed -= this.HeadersFooters_Changed;
            }
        }

        private void HeadersFooters_Changed(object sender, EventArgs e)
        {
            // Any change reported by either container is handled the same way as replacing the
            // container.
            this.DoOnHeadersFootersChanged();
        }

        internal void DoOnHeadersFootersChanged()
        {
            // Runs first so header/footer bodies point at the current root document and carry its
            // protection settings before layout or listeners react.
            this.UpdateHeadersFootersDocumentProperties();

            RadDocument document = this.GetRootDocument();
            // With no root document there is no layout to invalidate; while a measure pass is
            // running, invalidation and the presentation/content change are skipped, but listeners
            // below are still notified.
            if (document != null && !document.DocumentLayoutBox.IsMeasureInProgress)
            {
                this.InvalidateAssociatedBoxesLayout();
                document.RaisePresentationAndContentChange(true);
            }

            // Always raised, even when the section is detached or layout is being measured.
            this.RaiseOnHeadersFootersChanged();
        }

        private void RaiseOnHeadersFootersChanged()
        {
            // Raises for this section first, then walks forward through following sections.
            this.OnHeadersFootersChanged(EventArgs.Empty);

            Section nextSection = this.NextSibling as Section;
            // Continues only while the next section links at least one variant; for sections 1, 2,
            // 3 where 2 has a link and 3 has none, a change in 1 notifies 1 and 2 and then 3 only
            // because it follows 2 and is checked for its own links, stopping at the first section
            // without any.
            if (nextSection != null && nextSection.HasLinkedHeadersFooters)
            {
                nextSection.RaiseOnHeadersFootersChanged();
            }
        }

        #region Get helpers

        public HeaderFooterType GetHeaderFooterTypeByPageNumber(int pageNumber)
        {
            // Defaults to false when the section is not in a document, so only First or Default
            // can be returned then.
            bool hasDifferentEvenAndOddHeadersFooters = false;
            RadDocument document = this.GetRootDocument();
            if (document != null)
            {
                hasDifferentEvenAndOddHeadersFooters = document.HasDifferentEvenAndOddHeadersFooters;
            }

            // First-page handling wins over even/odd: if the section starts on page 2 and has a
            // different first page, page 2 returns First, not Even. FirstLayoutBox must be a
            // SectionLayoutBox, so this needs the section to be laid out.
            if (this.HasDifferentFirstPageHeaderFooter && pageNumber == ((SectionLayoutBox)this.FirstLayoutBox).PageNumber)
            {
                return HeaderFooterType.First;
            }

            // With even/odd enabled, page 4 gives Even and page 5 gives Default; odd pages use the
            // Default variant.
            if (hasDifferentEvenAndOddHeadersFooters && pageNumber % 2 == 0)
            {
                return HeaderFooterType.Even;
            }

            return HeaderFooterType.Default;
        }

        public Header GetHeaderByPageNumber(int pageNumber)
        {
            // Resolves the variant for the page, then follows links back to the section that
            // supplies it.
            return (Header)this.GetHeaderFooterByPageNumber(HeadersFootersType.Headers, pageNumber);
        }

        public Footer GetFooterByPageNumber(int pageNumber)
        {
            return (Footer)this.GetHeaderFooterByPageNumber(HeadersFootersType.Footers, pageNumber);
        }

        public Header GetHeaderByType(HeaderFooterType headerType)
        {
            // The public overloads always follow links, so the returned header may belong to an
            // earlier section.
            return (Header)this.GetHeaderFooterByType(HeadersFootersType.Headers, headerType, true);
        }

        public Footer GetFooterByType(HeaderFooterType footerType)
        {
            return (Footer)this.GetHeaderFooterByType(HeadersFootersType.Footers, footerType, true);
        }

        internal Header GetHeaderByType(HeaderFooterType headerType, bool getPreviousIfLinked)
        {
            // Internal overload lets callers ask for this section's own slot by passing false,
            // regardless of its link flag.
            return (Header)this.GetHeaderFooterByType(HeadersFootersType.Headers, headerType, getPreviousIfLinked);
        }

        internal Footer GetFooterByType(HeaderFooterType footerType, bool getPreviousIfLinked)
        {
            return (Footer)this.GetHeaderFooterByType(HeadersFootersType.Footers, footerType, getPreviousIfLinked);
        }

        private HeaderFooterBase GetHeaderFooterByPageNumber(HeadersFootersType headersFootersType, int pageNumber)
        {
            HeaderFooterType headerFooterType = this.GetHeaderFooterTypeByPageNumber(pageNumber);
            return this.GetHeaderFooterByType(headersFootersType, headerFooterType, true);
        }

        /// <summary>
        /// Picks the slot by container and variant, and any variant other than First or Even maps
        /// to Default.
        /// </summary>
        private HeaderFooterBase GetHeaderFooterByType(HeadersFootersType headersFootersType, HeaderFooterType headerFooterType, bool getPreviousIfLinked)
        {
            HeaderFooterBase result;

            switch (headersFootersType)
            {
                case HeadersFootersType.Headers:
                    switch (headerFooterType)
                    {
                        case HeaderFooterType.First:
                            result = this.Headers.First;
                            break;
                        case HeaderFooterType.Even:
                            result = this.Headers.Even;
                            break;
                        default :
                            result = this.Headers.Default;
                            break;
                    }
                    break;

                case HeadersFootersType.Footers:
                    switch (headerFooterType)
                    {
                        case HeaderFooterType.First:
                            result = this.Footers.First;
                            break;
                        case HeaderFooterType.Even:
                            result = this.Footers.Even;
                            break;
                        default:
                            result = this.Footers.Default;
                            break;
                    }
                    break;

                default:
                    // Only reachable if an undefined enum value is passed, since the private enum
                    // has just Headers and Footers.
                    throw new ArgumentException("headersFootersType");
            }

            // Link resolution is recursive: if sections 3 and 2 both link their Default header and
            // section 1 does not, asking section 3 returns section 1's header. A linked slot in
            // the first section, with no previous Section, resolves to its own slot.
            if (getPreviousIfLinked && result.IsLinkedToPrevious)
            {
                Section previousSection = this.PreviousSibling as Section;
                if (previousSection != null)
                {
                    result = previousSection.GetHeaderFooterByType(headersFootersType, headerFooterType, true);
                }
            }

            return result;
        }

        internal Section GetHeaderSourceSection(HeaderFooterType headerFooterType)
        {
            return this.GetHeaderFooterSourceSection(HeadersFootersType.Headers, headerFooterType);
        }

        internal Section GetFooterSourceSection(HeaderFooterType headerFooterType)
        {
            return this.GetHeaderFooterSourceSection(HeadersFootersType.Footers, headerFooterType);
        }

        private Section GetHeaderFooterSourceSection(HeadersFootersType headersFootersType, HeaderFooterType headerFooterType)
        {
            // Reads this section's own slot without following links, so the flag tested below is
            // this section's own.
            HeaderFooterBase headerFooter = this.GetHeaderFooterByType(headersFootersType, headerFooterType, false);

            if (headerFooter.IsLinkedToPrevious)
            {
                Section previousSection = this.PreviousSibling as Section;
                if (previousSection != null)
                {
                    // Recurses until a section whose slot is not linked, or that has no previous
                    // Section, and returns that section as the owner of the effective header or
                    // footer.
                    return previousSection.GetHeaderFooterSourceSection(headersFootersType, headerFooterType);
                }
            }

            return this;
        }

        #endregion

        #region Link and unlink

        internal void LinkAllHeadersFootersToPrevious()
        {
            // Links all six variants in one step, so every header and footer of this section is
            // taken from the previous section.
            this.Headers.First.IsLinkedToPrevious = true;
            this.Headers.Default.IsLinkedToPrevious = true;
            this.Headers.Even.IsLinkedToPrevious = true;
            this.Footers.First.IsLinkedToPrevious = true;
            this.Footers.Default.IsLinkedToPrevious = true;
            this.Footers.Even.IsLinkedToPrevious = true;
        }

        public void LinkHeaderToPrevious(HeaderFooterType headerFooterType)
        {
            this.LinkHeaderFooterToPrevious(HeadersFootersType.Headers, headerFooterType);
        }

        public void LinkFooterToPrevious(HeaderFooterType headerFooterType)
        {
            this.LinkHeaderFooterToPrevious(HeadersFootersType.Footers, headerFooterType);
        }

        private void LinkHeaderFooterToPrevious(HeadersFootersType headersFootersType, HeaderFooterType headerFooterType)
        {
            // Looks up without following links, so the flag is set on this section's own slot and
            // never on an earlier section's.
            HeaderFooterBase headerFooter = this.GetHeaderFooterByType(headersFootersType, headerFooterType, false);
            headerFooter.IsLinkedToPrevious = true;
        }

        public void UnlinkHeaderFromPrevious(HeaderFooterType headerFooterType)
        {
            this.UnlinkHeaderFooterFromPrevious(HeadersFootersType.Headers, headerFooterType);
        }

        public void UnlinkFooterFromPrevious(HeaderFooterType headerFooterType)
        {
            this.UnlinkHeaderFooterFromPrevious(HeadersFootersType.Footers, headerFooterType);
        }

        private void UnlinkHeaderFooterFromPrevious(HeadersFootersType headersFootersType, HeaderFooterType headerFooterType)
        {
            // Clears only this section's flag for the chosen variant; the header or footer stored
            // in this slot becomes visible again, whatever it holds.
            HeaderFooterBase headerFooter = this.GetHeaderFooterByType(headersFootersType, headerFooterType, false);
            headerFooter.IsLinkedToPrevious = false;
        }

        public bool IsHeaderLinkedToPrevious(HeaderFooterType headerFooterType)
        {
            return IsHeaderFooterLinkedToPrevious(HeadersFootersType.Headers, headerFooterType);
        }

        public bool IsFooterLinkedToPrevious(HeaderFooterType headerFooterType)
        {
            return this.IsHeaderFooterLinkedToPrevious(HeadersFootersType.Footers, headerFooterType);
        }

        private bool IsHeaderFooterLinkedToPrevious(HeadersFootersType headersFootersType, HeaderFooterType headerFooterType)
        {
            // Reports this section's own flag only; it does not say whether the previous section
            // is itself linked further back.
            HeaderFooterBase headerFooter = this.GetHeaderFooterByType(headersFootersType, headerFooterType, false);
            return headerFooter.IsLinkedToPrevious;
        }

        #endregion

        #region Set helpers

        public void SetHeaderByPageNumber(int pageNumber, Header header)
        {
            this.SetHeaderFooterByPageNumber(HeadersFootersType.Headers, pageNumber, header);
        }

        public void SetFooterByPageNumber(int pageNumber, Footer footer)
        {
            this.SetHeaderFooterByPageNumber(HeadersFootersType.Footers, pageNumber, footer);
        }

        public void SetHeaderByType(HeaderFooterType headerType, Header header)
        {
            this.SetHeaderFooterByType(HeadersFootersType.Headers, headerType, header);
        }

        public void SetFooterByType(HeaderFooterType footerType, Footer footer)
        {
            this.SetHeaderFooterByType(HeadersFootersType.Footers, footerType, footer);
        }

        private void SetHeaderFooterByPageNumber(HeadersFootersType headersFootersType, int pageNumber, HeaderFooterBase value)
        {
            // The page number only chooses the variant (First, Even or Default); the value is then
            // stored through the variant-based setter.
            HeaderFooterType headerFooterType = this.GetHeaderFooterTypeByPageNumber(pageNumber);
            this.SetHeaderFooterByType(headersFootersType, headerFooterType, value);
        }

        private void SetHeaderFooterByType(HeadersFootersType headersFootersType, HeaderFooterType headerFooterType, HeaderFooterBase value)
        {
            // The own slot is checked, not the resolved one, so the link flag of this section
            // decides where the write goes.
            HeaderFooterBase headerFooter = this.GetHeaderFooterByType(headersFootersType, headerFooterType, false);
            if (headerFooter.IsLinkedToPrevious)
            {
                Section previousSection = this.PreviousSibling as Section;
                if (previousSection != null)
                {
                    // A linked slot redirects the write to the previous section, recursively, so
                    // the new value lands on the section that actually supplies it and every
                    // section linked to that one shows it; this section's slot is left unchanged.
                    previousSection.SetHeaderFooterByType(headersFootersType, headerFooterType, value);
                    return;
                }
            }

            // Reached when the slot is not linked or there is no previous Section; the value is
            // stored in this section's container, and the casts throw if a Footer is passed for
            // headers or the reverse.
            switch (headersFootersType)
            {
                case HeadersFootersType.Headers:
                    switch (headerFooterType)
                    {
                        case HeaderFooterType.First:
                            this.Headers.First = (Header)value;
                            break;
                        case HeaderFooterType.Even:
                            this.Headers.Even = (Header)value;
                            break;
                        default:
                            this.Headers.Default = (Header)value;
                            break;
                    }
                    break;

                case HeadersFootersType.Footers:
                    switch (headerFooterType)
                    {
                        case HeaderFooterType.First:
                            this.Footers.First = (Footer)value;
                            break;
                        case HeaderFooterType.Even:
                            this.Footers.Even = (Footer)value;
                            break;
                        default:
                            this.Footers.Default = (Footer)value;
                            break;
                    }
                    break;

                default:
                    throw new ArgumentException("headersFootersType");
            }
        }

        #endregion

        /// <summary>
        /// Gets the height of the associated header.
        /// </summary>
        /// <returns>since the header height is relative to the header top margin, then the top margin is added to the result</returns>
        public float GetHeaderHeight(int pageNumber)
        {
            // Outside paged layout headers take no space, so the height is 0.
            DocumentLayoutMode layoutMode = this.GetRootDocument().LayoutMode;
            if (layoutMode == DocumentLayoutMode.Paged)
            {
                var header = this.GetHeaderByPageNumber(pageNumber);
                if (header != null)
                {
                    // For example a header with content height 30 and a HeaderTopMargin of 48
                    // gives 78; a null header gives 0 instead of the margin alone.
                    var contentSize = header.ContentSize;
                    return contentSize.Height + this.HeaderTopMargin;
                }
            }
            return 0;
        }

        /// <summary>
        /// Gets the height of the associated footer.
        /// </summary>
        /// <returns>since the footer height is relative to the footer bottom margin, then the bottom margin is added to the result</returns>
        public float GetFooterHeight(int pageNumber)
        {
            DocumentLayoutMode layoutMode = this.GetRootDocument().LayoutMode;
            if (layoutMode == DocumentLayoutMode.Paged)
            {
                var footer = this.GetFooterByPageNumber(pageNumber);
                if (footer != null)
                {
                    var contentSize = footer.ContentSize;
                    // Footer content height plus the bottom margin, for example 20 + 48 = 68;
                    // outside paged layout or with no footer the result is 0.
                    return contentSize.Height + this.FooterBottomMargin;
                }
            }
            return 0;
        }

        #endregion

        #region Header and Footer documents update mechanism

        private void UpdateHeadersFootersDocumentProperties()
        {
            // Owner binding runs before protection syncing, so the bodies already point at the
            // current main document when their protection settings are set.
            this.UpdateHeadersFootersOwnerDocument();
            this.UpdateHeadersFootersProtectionSynchronizators();
        }

        private void UpdateHeadersFootersOwnerDocument()
        {
            RadDocument document = this.GetRootDocument();
            // A detached section leaves the bodies' MainDocument as it was.
            if (document == null)
            {
                return;
            }

            this.SetMainDocument(document);
        }

        private void UpdateHeadersFootersProtectionSynchronizators()
        {
            // The handler is removed from the old root before the field is overwritten, so a
            // section moved between documents does not keep reacting to the old one or collect
            // duplicate subscriptions on the same one.
            if (this.previousParentDocument != null)
            {
                this.previousParentDocument.ProtectionSettingsChanged -= new EventHandler(this.radDocument_ProtectionSettingsChanged);
            }

            this.previousParentDocument = this.GetRootDocument();

            if (this.previousParentDocument != null)
            {
                // The subscription is remade on every call, so repeated calls for the same
                // document still leave a single handler attached.
                this.previousParentDocument.ProtectionSettingsChanged += new EventHandler(this.radDocument_ProtectionSettingsChanged);
            }

            // The initial push after rebinding is silent; only later protection changes from the
            // document are applied through the ProtectionSettings setter.
            this.UpdateHeadersFootersProtectionSettings(true);
        }

        private void radDocument_ProtectionSettingsChanged(object sender, EventArgs e)
        {
            // Fired by the root document when its protection settings change, so header and footer
            // bodies follow them.
            this.UpdateHeadersFootersProtectionSettings(false);
        }

        private void UpdateHeadersFootersProtectionSettings(bool setProtectionSettingsSilently)
        {
            RadDocument document = this.GetRootDocument();
            if (document != null)
            {
                foreach (var rd in this.GetAllHeaderFooterDocuments())
                {
                    // A separate DocumentProtectionSettings instance is constructed for each body
                    // from the root document's settings.
                    var docProtection = new DocumentProtectionSettings(document.ProtectionSettings);
                    if (setProtectionSettingsSilently)
                    {
                        rd.SetProtectionSettingsSilently(docProtection);
                    }
                    else
                    {
                        rd.ProtectionSettings = docProtection;
                    }
                }
            }
        }

        private void UpdateHeadersFootersStyleSynchronizators()
        {
            RadDocument document = this.GetRootDocument();
            if (document == null)
            {
                if (this.headerFooterStyleSynchronizers.Count > 0)
                {
                    this.headerFooterStyleSynchronizers.ForEach(s => s.Dispose());
                    this.headerFooterStyleSynchronizers.Clear();
                }
                return;
            }

            HashSet<RadDocument> headersAndDocuments = new HashSet<RadDocument>(this.GetAllHeaderFooterDocuments());
            HashSet<RadDocument> processedDocuments = new HashSet<RadDocument>();

            foreach (DocumentStyleRepositorySynchronizer s in this.headerFooterStyleSynchronizers.ToList())
            {
                if (!headersAndDocuments.Contains(s.ToDocument))
                {
                    s.Dispose();
                    this.headerFooterStyleSynchronizers.Remove(s);
                }
                else
                {
                    processedDocuments.Add(s.ToDocument);
                }
            }

            RadDocument rootDocument = this.GetRootDocument();
            if (rootDocument != null)
            {
                foreach (var rd in headersAndDocuments)
                {
                    if (!processedDocuments.Contains(rd))
                    {
                        DocumentStyleRepositorySynchronizer headerFooterStyleSynchronizer = new DocumentStyleRepositorySynchronizer(rootDocument, rd);
                        this.headerFooterStyleSynchronizers.Add(headerFooterStyleSynchronizer);
                    }
                }
            }
        }

        #endregion

        protected override void OnParentChanged()
        {
            // The base handling runs first, then the header/footer bodies are rebound to the new
            // root document and protection syncing is moved to it.
            base.OnParentChanged();

            this.UpdateHeadersFootersDocumentProperties();
        }

        public void SetMainDocument(RadDocument document)
        {
            // Points every non-null header and footer body at the given main document; a null
            // document is passed straight through to each body.
            foreach (RadDocument rd in this.GetAllHeaderFooterDocuments())
            {
                rd.MainDocument = document;
            }
        }

        /// <summary>
        /// Picks which of the two containers the shared get, set and link helpers work on.
        /// </summary>
        private enum HeadersFootersType
        {
            Headers,
            Footers
        }

        #region IContainChildDocument implementation

        public void OnChildDocumentContainerChanging()
        {
        }

        public void OnChildDocumentContainerChanged()
        {
        }

        #endregion

        #region Document styles

        /// <summary>
        /// Each definition below names a section property, marks it Inherited and
        /// NotXamlSerializable, reads its value through a field accessor on SectionProperties and
        /// supplies a default; the XAML defaults on the wrapper properties above use the same
        /// values.
        /// </summary>
        public static readonly StylePropertyDefinition<bool?, SectionProperties> HasDifferentFirstPageHeaderFooterProperty =
                    new StylePropertyDefinition<bool?, SectionProperties>(
                            "HasDifferentFirstPageHeaderFooter",
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.hasDifferentFirstPageHeaderFooterProperty,
                            false);

        public static readonly StylePropertyDefinition<SectionBreakType?, SectionProperties> PreviousSectionBreakTypeProperty =
                    new StylePropertyDefinition<SectionBreakType?, SectionProperties>(
                            "PreviousSectionBreakType",
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.previousSectionBreakTypeProperty,
                            SectionBreakType.NextPage);

        /// <summary>
        /// The page size and margin defaults come from DocumentDefaultSettings rather than
        /// literals.
        /// </summary>
        public static readonly StylePropertyDefinition<Size?, SectionProperties> PageSizeProperty = 
                    new StylePropertyDefinition<Size?, SectionProperties>(
                            "PageSize", 
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.pageSizeProperty,
                            DocumentDefaultSettings.DEFAULT_PAGE_SIZE);

        public static readonly StylePropertyDefinition<Padding?, SectionProperties> PageMarginProperty =
                    new StylePropertyDefinition<Padding?, SectionProperties>(
                            "PageMargin", 
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.pageMarginProperty,
                            DocumentDefaultSettings.DEFAULT_PAGE_MARGIN);

        public static readonly StylePropertyDefinition<PageOrientation?, SectionProperties> PageOrientationProperty =
                    new StylePropertyDefinition<PageOrientation?, SectionProperties>(
                            "PageOrientation", 
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.pageOrientationProperty,
                            PageOrientation.Rotate0);

        public static readonly StylePropertyDefinition<Lists.ListNumberingFormat?, SectionProperties> FootnotesNumberingFormatProperty =
                    new StylePropertyDefinition<Lists.ListNumberingFormat?, SectionProperties>(
                            "FootnotesNumberingFormat",
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.footnotesNumberingFormatProperty,
                            Lists.ListNumberingFormat.Decimal);

        public static readonly StylePropertyDefinition<int?, SectionProperties> FootnotesFirstNumberProperty =
                    new StylePropertyDefinition<int?, SectionProperties>(
                            "FootnotesFirstNumber",
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.footnotesFirstNumberProperty,
                            1);

        public static readonly StylePropertyDefinition<NumberingRestartType?, SectionProperties> FootnotesNumberingRestartTypeProperty =
                    new StylePropertyDefinition<NumberingRestartType?, SectionProperties>(
                            "FootnotesNumberingRestartType",
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.footnotesNumberingRestartTypeProperty,
                            NumberingRestartType.Continuous);

        public static readonly StylePropertyDefinition<Lists.ListNumberingFormat?, SectionProperties> EndnotesNumberingFormatProperty =
                    new StylePropertyDefinition<Lists.ListNumberingFormat?, SectionProperties>(
                            "EndnotesNumberingFormat", 
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.endnotesNumberingFormatProperty,
                            Lists.ListNumberingFormat.LowerRoman);

        public static readonly StylePropertyDefinition<int?, SectionProperties> EndnotesFirstNumberProperty =
                    new StylePropertyDefinition<int?, SectionProperties>(
                            "EndnotesFirstNumber", 
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.endnotesFirstNumberProperty,
                            1);

        public static readonly StylePropertyDefinition<NumberingRestartType?, SectionProperties> EndnotesNumberingRestartTypeProperty =
                    new StylePropertyDefinition<NumberingRestartType?, SectionProperties>(
                            "EndnotesNumberingRestartType", 
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.endnotesNumberingRestartTypeProperty,
                            NumberingRestartType.Continuous);

        /// <summary>
        /// HeaderTopMargin and FooterBottomMargin both default to 48, the same value the wrapper
        /// properties give to XamlSerializable.
        /// </summary>
        public static readonly StylePropertyDefinition<int?, SectionProperties> HeaderTopMarginProperty =
                    new StylePropertyDefinition<int?, SectionProperties>(
                            "HeaderTopMargin", 
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.headerTopMarginProperty,
                            48);

        public static readonly StylePropertyDefinition<int?, SectionProperties> FooterBottomMarginProperty =
                    new StylePropertyDefinition<int?, SectionProperties>(
                            "FooterBottomMargin",
                            StylePropertyOptions.Inherited | StylePropertyOptions.NotXamlSerializable,
                            p => p.footerBottomMarginProperty,
                            48);

        #endregion

        /// <summary>
        /// Raised by OnHeadersFootersChanged for this section and, through
        /// RaiseOnHeadersFootersChanged, for following sections with links.
        /// </summary>
        internal event EventHandler HeadersFootersChanged;

        protected virtual void OnHeadersFootersChanged(EventArgs e)
        {
            // The root document is told first, then this section's own subscribers.
            RadDocument document = this.GetRootDocument();
            if (document != null)
            {
                document.HeadersFootersChanged();
            }

            // The delegate is read into a local once, so a handler removed between the null check
            // and the call cannot cause a null invocation.
            var handler = this.HeadersFootersChanged;
            if (handler != null)
            {
                handler.Invoke(this, e);
            }
        }
    }
}
