namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
    /// <summary>
    /// How embedded UI containers go into the PDF: as a picture of the element, or not at all.
    /// </summary>
    public enum PdfInlineUIContainersExportMode
    {
        None,
        Image,
    }

    /// <summary>
    /// The document information dictionary (/Info) of the exported PDF; empty entries are left out.
    /// </summary>
    public class PdfDocumentInfo
    {
        public string Title { get; set; }

        public string Author { get; set; }

        public string Subject { get; set; }

        public string Keywords { get; set; }

        public string Creator { get; set; }

        public string Producer { get; set; }

        public bool IncludeCreationDate { get; set; }
    }

    /// <summary>
    /// Settings of the PDF export: compression of images and page contents (a deflater level of -1 means the
    /// default level), how embedded UI and comments are written, whether page body backgrounds are drawn, and
    /// the document information.
    /// </summary>
    public class PdfExportSettings
    {
        public PdfExportSettings()
        {
            this.ImagesCompressionMode = PdfImagesCompressionMode.Automatic;
            this.ImagesDeflaterCompressionLevel = -1;
            this.ContentsCompressionMode = PdfContentsCompressionMode.Automatic;
            this.ContentsDeflaterCompressionLevel = -1;
            this.InlineUIContainersExportMode = PdfInlineUIContainersExportMode.Image;
            this.FloatingUIContainersExportMode = PdfInlineUIContainersExportMode.Image;
            this.CommentsExportMode = PdfCommentsExportMode.None;
            this.DrawPageBodyBackground = true;
            this.DocumentInfo = new PdfDocumentInfo();
        }

        public PdfImagesCompressionMode ImagesCompressionMode { get; set; }

        public int ImagesDeflaterCompressionLevel { get; set; }

        public PdfContentsCompressionMode ContentsCompressionMode { get; set; }

        public int ContentsDeflaterCompressionLevel { get; set; }

        public PdfInlineUIContainersExportMode InlineUIContainersExportMode { get; set; }

        public PdfInlineUIContainersExportMode FloatingUIContainersExportMode { get; set; }

        public PdfCommentsExportMode CommentsExportMode { get; set; }

        public bool DrawPageBodyBackground { get; set; }

        public PdfDocumentInfo DocumentInfo { get; set; }
    }
}
