/*
 * Supplies the footer side of the header/footer presenter. It reads the section box's footer into
 * the nested editor and writes edits back through the owner editor's HeaderFooterUIContext. It
 * sizes the editing area from the bottom page margin and reports focus as footer focus. The base
 * class drives every override here, and UpdateSource runs only for user edits made in edit mode.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.UI;
    using Padding = Telerik.WinForms.Documents.Layout.Padding;

    public class FooterPresenter : HeaderFooterPresenterBase
    {
        #region Constructors

        public FooterPresenter()
        {
        }

        public FooterPresenter(DocumentPagePresenter owner)
            : base(owner)
        {
        }

        #endregion

        #region HeaderFooterPresenterBase Overrides

        public override DocumentEditorType DocumentEditorType
        {
            get
            {
                return DocumentEditorType.Footer;
            }
        }

        /// <summary>
        /// Also gives the height of the click rectangle shown outside edit mode, so that rectangle
        /// covers the final bottom page margin.
        /// </summary>
        public override double GetUIHeight()
        {
            return this.AssociatedSectionBox.CalculateFinalBottomPageMargin();
        }

        protected override RadDocument GetBody()
        {
            Footer footer = this.AssociatedSectionBox.GetFooter();
            // A footer without a body yields null, which the base turns into an empty flow
            // document in the nested editor.
            if (footer.Body == null)
            {
                return null;
            }

            return footer.Body.CreateDeepCopy(false);
        }

        protected override void UpdateSource()
        {
            // The footer that is stored is built from a copy of the edited document whose first
            // section numbers pages from 1 and whose flow padding is zero.
            RadDocument clone = this.BodyRichTextBox.Document.CreateDeepCopy(false);
            clone.Sections.First.FirstPageNumber = 1;
            clone.FlowModePadding = new Padding(0);

            HeaderFooterUIContext context = this.OwnerDocumentEditor.HeaderFooterUIContext;
            Section section = this.AssociatedSectionBox.AssociatedSection;
            HeaderFooterType headerFooterType = this.AssociatedSectionBox.GetHeaderFooterType();
            Footer footer = new Footer();
            footer.Body = clone;
            // The section and header/footer type choose which of the section's footers is
            // replaced.
            context.UpdateFooter(section, headerFooterType, footer);
        }

        protected override void UpdateBodyMargin()
        {
            Padding bodyMargin = this.AssociatedSectionBox.GetFooterContentMargins();
            // With no stored footer, the top margin is recomputed so the editor's content sits at
            // the bottom of the margin area. Example: bottom page margin 96, desired height 30,
            // vertical flow padding 10 and FooterBottomMargin 48 give top = 68 and a top margin of
            // 28. A negative difference clamps to 0.
            if (this.AssociatedSectionBox.GetFooter().Body == null)
            {
                Section section = this.AssociatedSectionBox.AssociatedSection;
                RadDocument currentBody = this.BodyRichTextBox.Document;
                float top = currentBody.DesiredSize.Height - currentBody.FlowModePadding.Vertical + section.FooterBottomMargin;
                int restMargin = (int)System.Math.Round(System.Math.Max(0, section.ActualPageMargin.Bottom - top));
                bodyMargin.Top = restMargin;
            }

            this.BodyRichTextBox.Padding = (System.Windows.Forms.Padding)Telerik.WinForms.Documents.Layout.ExtensionMethods.ToThickness(bodyMargin);
            this.BodyRichTextBox.BorderThickness = new System.Windows.Forms.Padding(0);
            this.BodyRichTextBox.VerticalScrollBarVisibility = ScrollBarVisibility.Hidden;
            this.BodyRichTextBox.HorizontalScrollBarVisibility = ScrollBarVisibility.Hidden;
        }

        protected override void UpdateOwnerUIContext()
        {
            // Runs when the nested editor gets focus; clearing IsHeaderFocused marks the footer as
            // the focused part.
            this.OwnerDocumentEditor.HeaderFooterUIContext.IsHeaderFocused = false;
        }

        protected override void UpdateOwnerEditingContext(HeaderFooterEditingContext context)
        {
            this.OwnerDocumentEditor.CurrentEditingContext.SetFooterContext(context);
        }

        #endregion
    }
}
