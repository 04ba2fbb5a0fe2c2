using System;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// Whether the document's styles go into the exported HTML as CSS classes.
    /// </summary>
    public enum StyleRepositoryExportMode
    {
        ExportStylesAsCssClasses,
        DontExportStyles,
    }

    /// <summary>
    /// Whether spans without formatting of their own are written as span elements.
    /// </summary>
    public enum SpanExportMode
    {
        DefaultBehavior,
        AlwaysExport,
    }

    /// <summary>
    /// How images go into the exported HTML.
    /// </summary>
    public enum ImageExportMode
    {
        AutomaticInline,
        Base64Encoded,
        Base64EncodedSplit,
        ImageExportingEvent,
        RawData,
        UriSource,
        Placeholder,
        None,
    }

    /// <summary>
    /// Whether a formatting is written into a class or into a style attribute.
    /// </summary>
    public enum ExportStyleTypes
    {
        Class,
        Style,
    }

    /// <summary>
    /// How HtmlFormatProvider writes HTML: a whole document or a fragment, formatting as classes or inline styles,
    /// bold/italic/underline as tags or styles, images, and the title.
    /// </summary>
    public class HtmlExportSettings
    {
        public HtmlExportSettings()
        {
            this.DocumentExportLevel = DocumentExportLevel.Document;
            this.StylesExportMode = StylesExportMode.Class;
            this.StyleRepositoryExportMode = StyleRepositoryExportMode.ExportStylesAsCssClasses;
            this.ImageExportMode = ImageExportMode.AutomaticInline;
            this.ExportStyleMetadata = true;
            this.Title = "Untitled";
        }

        public DocumentExportLevel DocumentExportLevel { get; set; }

        public StylesExportMode StylesExportMode { get; set; }

        public StyleRepositoryExportMode StyleRepositoryExportMode { get; set; }

        public SpanExportMode SpanExportMode { get; set; }

        public ImageExportMode ImageExportMode { get; set; }

        public bool ExportStyleMetadata { get; set; }

        public bool ExportFontStylesAsTags { get; set; }

        public bool ExportBoldAsStrong { get; set; }

        public bool ExportItalicAsEm { get; set; }

        public bool ExportHeadingsAsTags { get; set; }

        public bool ExportEmptyDocumentAsEmptyString { get; set; }

        public string Title { get; set; }

        /// <summary>
        /// Names the properties (e.g. "span" + "font-family") that are not written. Checked through
        /// HtmlHelper.IsPropertyForbiddenForExport.
        /// </summary>
        public System.Collections.Generic.HashSet<string> PropertiesToIgnore { get; } = new System.Collections.Generic.HashSet<string>(StringComparer.OrdinalIgnoreCase);

        public event EventHandler<ImageExportingEventArgs> ImageExporting;

        public event EventHandler<CssClassExportingEventArgs> CssClassExporting;

        public event EventHandler<InlineUIContainerExportingEventArgs> InlineUIContainerExporting;

        internal void OnImageExporting(ImageExportingEventArgs args)
        {
            if (this.ImageExporting != null)
            {
                this.ImageExporting(this, args);
            }
        }

        internal void OnCssClassExporting(CssClassExportingEventArgs args)
        {
            if (this.CssClassExporting != null)
            {
                this.CssClassExporting(this, args);
            }
        }

        internal void OnInlineUIContainerExporting(InlineUIContainerExportingEventArgs args)
        {
            if (this.InlineUIContainerExporting != null)
            {
                this.InlineUIContainerExporting(this, args);
            }
        }
    }
}
