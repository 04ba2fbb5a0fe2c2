using System;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// The header or footer being edited: its section and which of the section's headers
    /// (first, even or default) it is.
    /// </summary>
    public class HeaderFooterEditingContext
    {
        public HeaderFooterEditingContext(Section currentSection, HeaderFooterType currentHeaderFooterType)
        {
            this.CurrentSection = currentSection;
            this.CurrentHeaderFooterType = currentHeaderFooterType;
        }

        public Section CurrentSection { get; private set; }

        public HeaderFooterType CurrentHeaderFooterType { get; private set; }
    }

    /// <summary>
    /// What an editor is editing at the moment: the header or footer in header/footer edit mode
    /// and, when a note, comment or header editor is active, that editor's own context.
    /// </summary>
    public class EditingContext
    {
        private readonly IDocumentEditor owner;

        public EditingContext(IDocumentEditor owner)
        {
            this.owner = owner;
            this.ActiveDocumentEditorType = DocumentEditorType.MainDocument;
        }

        public IDocumentEditor Owner
        {
            get { return this.owner; }
        }

        /// <summary>The header being edited (null when no header is).</summary>
        public HeaderFooterEditingContext HeaderContext { get; private set; }

        /// <summary>The footer being edited (null when no footer is).</summary>
        public HeaderFooterEditingContext FooterContext { get; private set; }

        /// <summary>The context of the active sub-editor; null while the main document is edited.</summary>
        public EditingContext ActiveEditorEditingContext { get; private set; }

        public DocumentEditorType ActiveDocumentEditorType { get; private set; }

        public event EventHandler Changed;

        public void SetHeaderContext(HeaderFooterEditingContext context)
        {
            this.HeaderContext = context;
            this.FooterContext = null;
            this.OnChanged();
        }

        public void SetFooterContext(HeaderFooterEditingContext context)
        {
            this.FooterContext = context;
            this.HeaderContext = null;
            this.OnChanged();
        }

        public void ResetHeaderAndFooter()
        {
            if (this.HeaderContext == null && this.FooterContext == null)
            {
                return;
            }

            this.HeaderContext = null;
            this.FooterContext = null;
            this.OnChanged();
        }

        public void SetActiveEditorEditingContext(EditingContext activeEditorEditingContext, DocumentEditorType documentEditorType)
        {
            this.ActiveEditorEditingContext = activeEditorEditingContext;
            this.ActiveDocumentEditorType = documentEditorType;
            this.OnChanged();
        }

        protected virtual void OnChanged()
        {
            EventHandler handler = this.Changed;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }

    /// <summary>
    /// Which header/footer part of the page the user clicked, right-clicked or double-clicked
    /// last and which header/footer editor changed last, shared by the presenters of an editor.
    /// </summary>
    public class HeaderFooterUIContext
    {
        /// <summary>The header/footer presenter whose editor changed the document last.</summary>
        public Telerik.WinControls.RichTextEditor.UI.HeaderFooterPresenterBase LastChangeSource { get; set; }

        /// <summary>The page presenter double-clicked last in a header or footer.</summary>
        public IUILayerContainer LastDoubleClickSource { get; private set; }

        /// <summary>True when the last double-click was in the header (false: in the footer).</summary>
        public bool IsHeaderClicked { get; private set; }

        public bool IsHeaderFocused { get; set; }

        public bool ForceHeaderFocus { get; set; }

        public bool ForceFooterFocus { get; set; }

        public bool IsHeaderFooterLastClickSource { get; private set; }

        public bool IsHeaderLastRightClickSource { get; private set; }

        public bool IsFooterLastRightClickSource { get; private set; }

        /// <summary>Raised when the header and footer editors must take over the main editor's properties again.</summary>
        public event EventHandler HeaderFooterEditorPropertiesSynchronizationNeeded;

        /// <summary>Raised when a header editor asks the main editor to take its header into the document.</summary>
        public event EventHandler<HeaderUpdateNeededEventArgs> HeaderUpdateNeeded;

        /// <summary>Raised when a footer editor asks the main editor to take its footer into the document.</summary>
        public event EventHandler<FooterUpdateNeededEventArgs> FooterUpdateNeeded;

        public void UpdateHeader(Section section, HeaderFooterType headerFooterType, Header header)
        {
            EventHandler<HeaderUpdateNeededEventArgs> handler = this.HeaderUpdateNeeded;
            if (handler != null)
            {
                handler(this, new HeaderUpdateNeededEventArgs(section, headerFooterType, header));
            }
        }

        public void UpdateFooter(Section section, HeaderFooterType headerFooterType, Footer footer)
        {
            EventHandler<FooterUpdateNeededEventArgs> handler = this.FooterUpdateNeeded;
            if (handler != null)
            {
                handler(this, new FooterUpdateNeededEventArgs(section, headerFooterType, footer));
            }
        }

        public void SetDoubleClickSource(IUILayerContainer source, bool isHeader)
        {
            this.LastDoubleClickSource = source;
            this.IsHeaderClicked = isHeader;
        }

        public void ResetDoubleClickSource()
        {
            this.LastDoubleClickSource = null;
            this.IsHeaderClicked = false;
        }

        public void SetLastClickSource(bool isHeaderOrFooter)
        {
            this.IsHeaderFooterLastClickSource = isHeaderOrFooter;
        }

        public void SetLastRightClickSource(bool isInHeaderOrFooter, bool isInHeader)
        {
            this.IsHeaderLastRightClickSource = isInHeaderOrFooter && isInHeader;
            this.IsFooterLastRightClickSource = isInHeaderOrFooter && !isInHeader;
        }

        public void OnHeaderFooterEditorPropertiesSynchronizationNeeded()
        {
            EventHandler handler = this.HeaderFooterEditorPropertiesSynchronizationNeeded;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }
    }

    /// <summary>A header to set on a section: the section, which of its headers, and the new header.</summary>
    public class HeaderUpdateNeededEventArgs : EventArgs
    {
        public HeaderUpdateNeededEventArgs(Section section, HeaderFooterType headerFooterType, Header headerFooter)
        {
            this.Section = section;
            this.HeaderFooterType = headerFooterType;
            this.HeaderFooter = headerFooter;
        }

        public Section Section { get; private set; }

        public HeaderFooterType HeaderFooterType { get; private set; }

        public Header HeaderFooter { get; private set; }
    }

    /// <summary>A footer to set on a section: the section, which of its footers, and the new footer.</summary>
    public class FooterUpdateNeededEventArgs : EventArgs
    {
        public FooterUpdateNeededEventArgs(Section section, HeaderFooterType headerFooterType, Footer headerFooter)
        {
            this.Section = section;
            this.HeaderFooterType = headerFooterType;
            this.HeaderFooter = headerFooter;
        }

        public Section Section { get; private set; }

        public HeaderFooterType HeaderFooterType { get; private set; }

        public Footer HeaderFooter { get; private set; }
    }
}
