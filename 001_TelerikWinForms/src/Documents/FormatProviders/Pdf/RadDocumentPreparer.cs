/*
 * Temporarily rewrites a document into the form the PDF export needs. It forces paged layout and
 * replaces the font families of spans, list levels and text watermarks with the names
 * PdfHelper.GetFontName returns. It then measures and arranges the document. Each replaced font is
 * recorded against the object it was taken from. Dispose writes these back and restores the
 * original layout mode, so the preparer is meant to wrap the export in a using block. The main
 * document and every header and footer document of each section go through the same processing.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
    class RadDocumentPreparer : IDisposable
    {
        private RadDocument document;

        /// <summary>
        /// Only objects whose font actually changed are recorded, so Dispose assigns nothing else.
        /// </summary>
        Dictionary<Span, FontFamily> oldSpanValues = new Dictionary<Span, FontFamily>();
        Dictionary<ListLevelStyle, FontFamily> oldListLevelValues = new Dictionary<ListLevelStyle, FontFamily>();
        Dictionary<WatermarkTextSettings, FontFamily> oldWatermarkTextSettingsFontValues = new Dictionary<WatermarkTextSettings, FontFamily>();
        DocumentLayoutMode oldLayoutMode;

        public RadDocumentPreparer(RadDocument document)
        {
            this.document = document;

            // The layout mode is captured before it is changed, so Dispose can put it back.
            this.oldLayoutMode = this.document.LayoutMode;

            if (this.document.LayoutMode != DocumentLayoutMode.Paged)
            {
                this.document.LayoutMode = DocumentLayoutMode.Paged;
            }

            this.ProcessDocument(this.document);

            foreach (Section section in this.document.Sections)
            {
                foreach (var headerFooter in section.GetAllHeaderFooterDocuments())
                {
                    this.ProcessDocument(headerFooter);
                }
            }

            // Layout runs after all font replacements, so the layout boxes are built with the
            // replaced fonts.
            this.document.Measure(RadDocument.MAX_DOCUMENT_SIZE);
            this.document.Arrange(new Model.RectangleF(Model.PointF.Empty, document.DesiredSize));
        }

        /// <summary>
        /// Walks every paragraph of the given document. List lookups go through the main document's
        /// ListManager and StyleRepository even when a header or footer document is being
        /// processed.
        /// </summary>
        private void ProcessDocument(RadDocument documentToProcess)
        {
            foreach (Paragraph paragraph in documentToProcess.EnumerateChildrenOfType<Paragraph>())
            {
                if (paragraph.IsInList)
                {
                    DocumentList list = this.document.ListManager.GetDocumentListById(paragraph.ListId);
                    ListLevelStyle listLevel;
                    // A list whose style links to a numbering style takes its level from the list
                    // named by that style's paragraph properties. A link that does not resolve to
                    // a style throws InvalidOperationException.
                    if (list.Style.NumStyleLink == null)
                    {
                        listLevel = list.Style.Levels[paragraph.ListLevel];
                    }
                    else
                    {
                        StyleDefinition styleDefinition = this.document.StyleRepository.GetValueOrNull(list.Style.NumStyleLink, true);
                        if (styleDefinition != null)
                        {
                            listLevel = this.document.ListManager.GetDocumentListById(styleDefinition.ParagraphProperties.ListId).Style.Levels[paragraph.ListLevel];
                        }
                        else
                        {
                            throw new InvalidOperationException();
                        }
                    }

                    // A list level without its own font family is left untouched.
                    if (listLevel.FontFamily != null)
                    {
                        string fontName = PdfHelper.GetFontName(listLevel.FontFamily);
                        if (listLevel.FontFamily.Source != fontName)
                        {
                            this.oldListLevelValues[listLevel] = listLevel.FontFamily;
                            listLevel.FontFamily = new FontFamily(fontName);
                        }
                    }
                }

                foreach (Span span in paragraph.EnumerateChildrenOfType<Span>())
                {
                    string fontName = PdfHelper.GetFontName(span.FontFamily);
                    if (span.FontFamily.Source != fontName)
                    {
                        this.oldSpanValues[span] = span.FontFamily;
                        span.FontFamily = new FontFamily(fontName);
                    }
                }

                // This loop checks the watermark font of every non-null header in each section. It
                // sits inside the paragraph loop, so it runs once per paragraph.
                foreach (Section section in documentToProcess.Sections)
                {
                    foreach (HeaderFooterBase headerFooter in section.Headers.GetAllNotNullHeadersFooters())
                    {
                        Header header = headerFooter as Header;
                        if (header != null)
                        {
                            if (header.WatermarkSettings.Type == WatermarkType.TextWatermark)
                            {
                                // The temporary span only carries the watermark's font for the
                                // same font-name check used for real spans. It is never added to
                                // the document.
                                Span span = new Span()
                                {
                                    FontFamily = header.WatermarkSettings.TextSettings.FontFamily,
                                    FontSize = header.WatermarkSettings.TextSettings.FontSize
                                };
                                string fontName = PdfHelper.GetFontName(span.FontFamily);
                                if (span.FontFamily.Source != fontName)
                                {
                                    this.oldWatermarkTextSettingsFontValues[header.WatermarkSettings.TextSettings] = span.FontFamily;
                                    header.WatermarkSettings.TextSettings.FontFamily = new FontFamily(fontName);
                                }
                            }
                        }
                    }
                }
            }
        }

        public RadDocument Document
        {
            get
            {
                return this.document;
            }
        }

        /// <summary>
        /// Restores spans, then list levels, then watermark settings, then the layout mode, which
        /// is assigned only if it now differs from the saved one.
        /// </summary>
        public void Dispose()
        {
            foreach (var kvp in this.oldSpanValues)
            {
                kvp.Key.FontFamily = kvp.Value;
            }
            foreach (var kvp in this.oldListLevelValues)
            {
                kvp.Key.FontFamily = kvp.Value;
            }
            foreach (var kvp in this.oldWatermarkTextSettingsFontValues)
            {
                kvp.Key.FontFamily = kvp.Value;
            }
            if (this.document.LayoutMode != this.oldLayoutMode)
            {
                this.document.LayoutMode = this.oldLayoutMode;
            }
        }
    }
}
