/*
 * Declares the delegates, event argument types and settings through which an HTML import is
 * configured and extended, plus the per-scope state the importer stacks. Settings flags steer
 * stylesheet use and heading styles, and their events let callers redirect or take over image
 * loading, substitute missing fonts, and build inline or floating UI containers from HTML text
 * collected between marker comments. HtmlDocumentImporterState carries the block container and the
 * two flags that decide when a new paragraph or a line break is needed.
 */
using System;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Import
{
    public delegate void ImageLoadingHandler(LoadImageEventArgs eventArgs);

    public delegate void FontSubstitutingHandler ( FontSubstitutingEventArgs e );

    /// <summary>
    /// Raised for each img src that is not a data URI. Url starts as the raw src. A handler may
    /// rewrite it, and the importer builds the image's UriSource from the final value unless
    /// Handled is set.
    /// </summary>
    public class LoadImageEventArgs
    {
        #region object construction
        public LoadImageEventArgs(ImageInline imageInline, string sourceUrl)
        {
            this.imageInline = imageInline;
            this.sourceUrl = sourceUrl;
        }
        #endregion

        #region public properties
        public string Url
        {
            get
            {
                return this.sourceUrl;
            }
            set
            {
                this.sourceUrl = value;
            }
        }

        public bool Handled { get; set; }

        #endregion

        #region private vars
        private ImageInline imageInline;

        private string sourceUrl;
        #endregion
    }

    /// <summary>
    /// SubstitutionFontFamily starts as the importer's proposed fallback. Whatever value it holds
    /// after the handlers run, including null, becomes the span's font.
    /// </summary>
    public sealed class FontSubstitutingEventArgs : EventArgs
    {
        #region object construction

        public FontSubstitutingEventArgs(string sourceFontFamilyName, FontFamily substitutionFontFamily)
        {
            this.substitutionFontFamily = substitutionFontFamily;
            this.sourceFontFamilyName = sourceFontFamilyName;
        }
        #endregion

        #region public properties

        public string SourceFontFamilyName
        {
            get
            {
                return sourceFontFamilyName;
            }
        }

        public FontFamily SubstitutionFontFamily
        {
            get
            {
                return substitutionFontFamily;
            }
            set
            {
                substitutionFontFamily = value;
            }
        }

        #endregion

        #region private vars

        private string sourceFontFamilyName;
        private FontFamily substitutionFontFamily;
        #endregion
    }

    /// <summary>
    /// UseDefaultStylesheetForFontProperties is read only when an importer is constructed.
    /// UseHtmlHeadingStyles is read throughout each import.
    /// </summary>
    public class HtmlImportSettings
    {
        public bool UseDefaultStylesheetForFontProperties { get; set; }

        public bool UseHtmlHeadingStyles { get; set; }

        #region events

        public event ImageLoadingHandler LoadImage;

        public event FontSubstitutingHandler FontSubstituting;

        public event EventHandler<InlineUIContainerImportingEventArgs> InlineUIContainerImporting;

        public event EventHandler<InlineUIContainerImportedEventArgs> InlineUIContainerImported;

        public event EventHandler<FloatingUIContainerImportingEventArgs> FloatingUIContainerImporting;

        public event EventHandler<FloatingUIContainerImportedEventArgs> FloatingUIContainerImported;

        #endregion

        #region event helper methods

        /// <summary>
        /// With no subscribers the arguments are left untouched, so the proposed fallback font is
        /// used.
        /// </summary>
        public virtual void OnFontSubstituting ( FontSubstitutingEventArgs e )
        {
            if ( this.FontSubstituting != null )
            {
                this.FontSubstituting ( e );
            }
        }

        internal void CallOnLoadImageEvent(LoadImageEventArgs eventArgs)
        {
            if (LoadImage != null)
            {
                LoadImage(eventArgs);
            }
        }

        /// <summary>
        /// Raised when a container's end marker is reached, before any container is created.
        /// Setting Handled suppresses the default empty container and its Imported event.
        /// </summary>
        internal void OnInlineUIContainerImporting(InlineUIContainerImportingEventArgs e)
        {
            if (this.InlineUIContainerImporting != null)
            {
                this.InlineUIContainerImporting(this, e);
            }
        }

        internal void OnInlineUIContainerImported(InlineUIContainerImportedEventArgs e)
        {
            if (this.InlineUIContainerImported != null)
            {
                this.InlineUIContainerImported(this, e);
            }
        }

        internal void OnFloatingUIContainerImporting(FloatingUIContainerImportingEventArgs e)
        {
            if (this.FloatingUIContainerImporting != null)
            {
                FloatingUIContainerImporting(this, e);
            }
        }

        internal void OnFloatingUIContainerImported(FloatingUIContainerImportedEventArgs e)
        {
            if (this.FloatingUIContainerImported != null)
            {
                FloatingUIContainerImported(this, e);
            }
        }

        #endregion
    }

    /// <summary>
    /// One entry per open element scope in the importer's state stack.
    /// </summary>
    internal class HtmlDocumentImporterState
    {
        public HtmlDocumentImporterState()
        {
            this.Properties = new CssDeclarationCollection();
        }

        /// <summary>
        /// Copies the container and clones the properties but leaves both flags false, so each
        /// child scope starts with no pending paragraph break or line break.
        /// </summary>
        public HtmlDocumentImporterState(HtmlDocumentImporterState parentState)
        {
            this.Properties = parentState.Properties.Clone();
            this.Container = parentState.Container;
        }

        public IBlockContainer Container { get; set; }
        public CssDeclarationCollection Properties { get; set; }
        /// <summary>
        /// True after a paragraph, list or similar structure closes. The next content then opens a
        /// new paragraph instead of appending to the last one.
        /// </summary>
        public bool IsAfterParagraph { get; set; }
        /// <summary>
        /// True right after a block element such as div ends. The next content in the same
        /// paragraph is preceded by a line break.
        /// </summary>
        public bool IsAfterBlock { get; set; }
    }
}
