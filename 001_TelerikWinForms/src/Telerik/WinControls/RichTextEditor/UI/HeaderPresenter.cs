/*
 * Lets a section's page header be edited in its own rich text box, working through overridden
 * hooks of the header/footer presenter base. The body is loaded as a deep copy of the section's
 * header, and the edited document is copied back as a new Header through the owner editor's
 * header/footer UI context. Box padding comes from the section box's header margins, and header
 * focus and editing context are set on the owner editor.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    using System;
    using System.Linq;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.UI;
    using System.Windows.Forms;
    using Padding = Telerik.WinForms.Documents.Layout.Padding;

    public class HeaderPresenter : HeaderFooterPresenterBase
    {
        #region Properties

        public override DocumentEditorType DocumentEditorType
        {
            get
            {
                return DocumentEditorType.Header;
            }
        }

        #endregion

        #region Constructors

        public HeaderPresenter()
        {
        }

        public HeaderPresenter(DocumentPagePresenter owner) : base(owner)
        {

        }

        #endregion

        #region Methods

        /// <summary>
        /// The header's UI height is the section box's final top page margin.
        /// </summary>
        public override double GetUIHeight()
        {
            return this.AssociatedSectionBox.CalculateFinalTopPageMargin();
        }

        protected override RadDocument GetBody()
        {
            Header header = this.AssociatedSectionBox.GetHeader();
            if (header.Body == null)
            {
                return null;
            }

            // A deep copy, so edits reach the section only when UpdateSource writes them back.
            return header.Body.CreateDeepCopy(false);
        }

        protected override void UpdateSource()
        {
            RadDocument body = this.BodyRichTextBox.Document.CreateDeepCopy(false);

            // The stored copy numbers pages from 1 and has no flow-mode padding.
            body.Sections.First.FirstPageNumber = 1;
            body.FlowModePadding = new Padding(0);
            
            HeaderFooterUIContext context = this.OwnerDocumentEditor.HeaderFooterUIContext;
            Section section = this.AssociatedSectionBox.AssociatedSection;
            HeaderFooterType slotType = this.AssociatedSectionBox.GetHeaderFooterType();

            Header header = new Header();
            header.Body = body;
            // Copies the current watermark settings, since the new Header would otherwise lose
            // them.
            header.WatermarkSettings = this.AssociatedSectionBox.GetHeader().WatermarkSettings;
            context.UpdateHeader(section, slotType, header);
        }

        protected override void UpdateBodyMargin()
        {
            Padding margins = this.AssociatedSectionBox.GetHeaderContentMargins();

            // With no header body, the bottom margin fills what is left of the top page margin.
            // Example: Top 96, desired height 40, vertical flow padding 10, HeaderTopMargin 48
            // gives a slot of 78 and a bottom margin of 18. A larger slot clamps the margin to 0.
            if (this.AssociatedSectionBox.GetHeader().Body == null)
            {
                Section section = this.AssociatedSectionBox.AssociatedSection;
                RadDocument body = this.BodyRichTextBox.Document;
                double ownerSlotHeight = body.DesiredSize.Height - body.FlowModePadding.Vertical + section.HeaderTopMargin;
                double bottomMargin = Math.Max(0, section.ActualPageMargin.Top - ownerSlotHeight);
                margins.Bottom = (int)Math.Round(bottomMargin);
            }

            this.BodyRichTextBox.Padding = margins.ToThickness();
            this.BodyRichTextBox.BorderThickness =  new System.Windows.Forms.Padding(0);

			// Scroll bars stay hidden, as the box is sized to its slot.
			this.BodyRichTextBox.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden;
			this.BodyRichTextBox.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden;
        }

        protected override void UpdateOwnerUIContext()
        {
            this.OwnerDocumentEditor.HeaderFooterUIContext.IsHeaderFocused = true;
        }

        protected override void UpdateOwnerEditingContext(HeaderFooterEditingContext context)
        {
            this.OwnerDocumentEditor.CurrentEditingContext.SetHeaderContext(context);
        }

        #endregion
    }
}
