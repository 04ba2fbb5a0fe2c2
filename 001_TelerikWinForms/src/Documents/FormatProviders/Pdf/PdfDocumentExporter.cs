/*
 * Converts a laid-out rich-text document into a PDF file written to a stream. Export creates one
 * PDF page for each section layout box, then writes each page's content along with its link
 * annotations, then the catalog, document information, cross-reference table, trailer and end
 * marker. Each page's content comes from a callback: headers, footers and the watermark are drawn
 * first, then the section body in a fixed back-to-front paint order. Text is split into runs by
 * SplitText so that characters the span's font lacks are drawn in a fallback font. Fonts, images
 * and underline/strikethrough decorators are shared by all pages and live as long as the exporter
 * instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.FormatProviders.Pdf.Fonts;
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.Windows.Media.Imaging;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
    internal class PdfDocumentExporter
    {
        #region Static methods (Private -> General)

        /// <summary>
        /// Returns the list marker string for a paragraph, or an empty string when the paragraph is
        /// null, is not in a list, or is not attached to a root document; the root document's list
        /// manager is consulted only after all three checks pass.
        /// </summary>
        private static string GetListItemText(Paragraph paragraph)
        {
            if (paragraph == null || !paragraph.IsInList || paragraph.GetRootDocument() == null)
            {
                return "";
            }

            return paragraph.GetRootDocument().ListManager.GetListItemString(paragraph, false);
        }

        /// <summary>
        /// Limits the alpha of the watermark image to the given value and resizes it to the
        /// watermark's size. Each packed ARGB pixel is unpacked; a pixel whose alpha is at or above
        /// the cap is set to the cap, and more transparent pixels keep their alpha. With a cap of
        /// 128, an opaque pixel (alpha 255) becomes 128, while a pixel with alpha 40 stays at 40.
        /// </summary>
        private static RadBitmap SetImageAlpha(WatermarkImageSettings imageSettings, byte alpha)
        {
            RadBitmap bitmap = new RadBitmap((BitmapSource)imageSettings.ImageSource);
            int[] data = bitmap.GetPixels();

            for (int i = 0; i < data.Length; i++)
            {
                byte a = (byte)((data[i] >> 24) & 0xFF); // argb
                byte r = (byte)((data[i] >> 16) & 0xFF);
                byte g = (byte)((data[i] >> 8) & 0xFF);
                byte b = (byte)(data[i] & 0xFF);

                if (a >= alpha)
                {
                    // Repacks with the capped alpha in the high byte; with a cap of 128 the shift
                    // sets the sign bit, so the int is negative, which is the expected packed
                    // form.
                    data[i] = alpha << 24 | r << 16 | g << 8 | b;
                }
            }

            RadBitmap newBitmap = new RadBitmap(bitmap.Width, bitmap.Height, data);
            // Width and height are truncated to int before resizing, so 199.8 becomes 199.
            return newBitmap.Resize((int)imageSettings.Width, (int)imageSettings.Height);
        }

        #endregion

        #region Constructors

        /// <summary>
        /// The font pool and the image pool are created here and used for every page, so fonts and
        /// images are shared across the whole export.
        /// </summary>
        public PdfDocumentExporter(PdfExportSettings exportSettings, RadDocument document, Stream output, Panel measuringPanel, GlyphManager glyphManager)
        {
            this.exportSettings = exportSettings;
            this.document = document;
            this.output = output;
            this.measuringPanel = measuringPanel;
            this.fontPool = new PdfFontPool(glyphManager);
            this.imagePool = new PdfImagePool(this.exportSettings, this.measuringPanel);
            this.underlineDecorator = new PdfUnderlineDecorator();
            this.strikethroughDecorator = new PdfStrikethroughDecorator();
            this.glyphManager = glyphManager;
        }

        #endregion

        #region Members

        private readonly PdfExportSettings exportSettings;
        private readonly RadDocument document;
        private readonly Stream output;
        private readonly PdfFontPool fontPool;
        private readonly PdfImagePool imagePool;
        private readonly PdfUnderlineDecorator underlineDecorator;
        private readonly PdfStrikethroughDecorator strikethroughDecorator;
        private readonly Panel measuringPanel;
        private readonly GlyphManager glyphManager;
        /// <summary>
        /// Set at the start of Export and used only there; it stays null until Export runs.
        /// </summary>
        private PdfAnnotationsExporter hyperlinkExporter;

        #endregion

        #region Methods (Private)

        /// <summary>
        /// Text is positioned at the span box's page-relative top-left corner, and the default font
        /// key is taken from the span's own font settings.
        /// </summary>
        private IEnumerable<PdfText> SplitSpan(SpanLayoutBox layoutBox)
        {
            Span span = layoutBox.AssociatedSpan;
            PdfFontKey defaultFontKey = new PdfFontKey(span);
            RectangleF spanRect = PdfHelper.GetPageRelativeRectangle(layoutBox);
            Point location = spanRect.Location.ToPoint();
            return this.SplitText(layoutBox.Text, defaultFontKey, span.FontSize, location);
        }

        #endregion

        #region Methods (General)

        #region Methods (Public)

        /// <summary>
        /// Write order matters: the header comes first, page contents follow, and the
        /// cross-reference table is written only after every object so that it can list them; the
        /// trailer references that table, the catalog and the document information.
        /// </summary>
        public void Export()
        {
            PdfWriter writer = new PdfWriter(this.output, this.exportSettings);

            PdfDocumentInformation documentInformation = new PdfDocumentInformation(this.exportSettings.DocumentInfo);
            PdfProcSet procSet = new PdfProcSet();
            PdfPages pages = new PdfPages();
            PdfCatalog catalog = new PdfCatalog(pages);

            new PdfHeader().WriteTo(writer);

            // Filled completely in the first loop before any annotations are processed; the
            // annotations exporter gets this same dictionary instance.
            Dictionary<SectionLayoutBox, PdfPage> sectionToPage = new Dictionary<SectionLayoutBox, PdfPage>();

            this.hyperlinkExporter = new PdfAnnotationsExporter(this.exportSettings, this.document, sectionToPage);

            foreach (SectionLayoutBox sectionBox in this.document.DocumentLayoutBox.ChildLayoutBoxes)
            {
                PdfPage page = new PdfPage();
                page.Pages = pages;

                pages.Pages.Add(page);

                page.Resources = new PdfPageResources(procSet);

                Section section = sectionBox.AssociatedSection;
                // A local copy per iteration keeps each content callback tied to its own section
                // box rather than to the loop variable.
                var currentSectionBox = sectionBox;
                // The page body is produced by the callback passed here, which runs ExportPage for
                // this section with the page-size content writer.
                page.Content = new PdfContents(page.Resources, section.ActualPageSize.ToSize(),
                    (contentsWriter) => this.ExportPage(currentSectionBox, contentsWriter), this.glyphManager);

                sectionToPage[sectionBox] = page;
            }

            foreach (KeyValuePair<SectionLayoutBox, PdfPage> keyValuePair in sectionToPage)
            {
                SectionLayoutBox sectionBox = keyValuePair.Key;
                PdfPage page = keyValuePair.Value;

                // Annotations are built only after every section has a page in sectionToPage, so
                // the exporter can look up the page for any section.
                page.Annotations = this.hyperlinkExporter.ProcessSection(sectionBox);

                writer.WritePdfObject(page.Content);
            }
            writer.WritePdfObject(catalog);
            writer.WritePdfObject(documentInformation);

            writer.CrossReferenceTable.WriteTo(writer);

            PdfTrailer trailer = new PdfTrailer(documentInformation, catalog, writer.CrossReferenceTable);
            trailer.WriteTo(writer);

            new PdfEof().WriteTo(writer);

            writer.Flush();
        }

        private void PaintParagraphBullet(PdfContentsWriter writer, Paragraph paragraph, RectangleF rect)
        {
            SpanProperties bulletStyleProperties = this.document.ListManager.GetBulletStyleProperties(paragraph);
            PdfFontKey fontKey = new PdfFontKey(bulletStyleProperties.FontFamily.Source, bulletStyleProperties.FontStyle, bulletStyleProperties.FontWeight);

            // The bullet text goes through SplitText as well, so marker characters missing from
            // the bullet font are drawn in a fallback font, each run placed after the width of the
            // runs before it.
            foreach (PdfText text in this.SplitText(GetListItemText(paragraph), fontKey, bulletStyleProperties.FontSize, rect.Location.ToPoint()))
            {
                writer.DrawString(bulletStyleProperties.ForeColor, text.Location, this.fontPool.GetFont(text), bulletStyleProperties.FontSize, text.Text);
            }
        }

        /// <summary>
        /// Picks the first inline that is not an annotation marker, so bookmark or comment markers
        /// at the start of a paragraph don't decide where the bullet sits; if every inline is a
        /// marker, the first inline is used.
        /// </summary>
        private Inline GetRelevantInlineFromParagraph(Paragraph paragraph)
        {
            InlineCollection inlines = paragraph.Inlines;

            Inline relevantInline = inlines.FirstOrDefault(i => !(i is AnnotationMarkerBase));

            if (relevantInline == null)
            {
                relevantInline = paragraph.Inlines.First;
            }

            return relevantInline;
        }

        /// <summary>
        /// Only the first layout box of a listed paragraph reaches here (see
        /// ExportSectionLayoutBox), so a paragraph split across pages gets its bullet once.
        /// </summary>
        private void ProcessParagraphBullets(PdfContentsWriter writer, Paragraph paragraph)
        {
            if (!paragraph.IsInList)
            {
                return;
            }

            ParagraphLayoutBox paragraphBox = ((ParagraphLayoutBox)paragraph.FirstLayoutBox);
            RectangleF paragraphRect = PdfHelper.GetPageRelativeRectangle(paragraphBox);
            RectangleF rect = PdfHelper.GetPageRelativeRectangle(this.GetRelevantInlineFromParagraph(paragraph).FirstLayoutBox);

            // The bullet's X comes from the paragraph box and its Y and height from the first
            // relevant inline, so the marker sits at the paragraph's left edge on the first text
            // line; the width is fixed at 100.
            RectangleF withZeroWidth = new RectangleF(paragraphRect.X, rect.Y, 100, rect.Height);

            this.PaintParagraphBullet(writer, paragraph, withZeroWidth);
        }

        private void ExportSpan(SpanLayoutBox spanBox, PdfContentsWriter writer)
        {
            Span span = spanBox.AssociatedSpan;
            // Drawing uses the span's final font size, while SplitSpan passes span.FontSize, which
            // SplitText uses only to measure run widths.
            double finalFontSize = span.CalculateFinalFontSize();
            foreach (PdfText text in this.SplitSpan(spanBox))
            {
                writer.DrawString(span.ForeColor, text.Location, this.fontPool.GetFont(text), finalFontSize, text.Text);
            }
        }

        /// <summary>
        /// Draws highlight backgrounds before any text so the glyphs painted later sit on top of
        /// them.
        /// </summary>
        private void ExportPageHighlights(SectionLayoutBox sectionBox, PdfContentsWriter writer)
        {
            foreach (SpanLayoutBox spanBox in sectionBox.LayoutBoxIterator<SpanLayoutBox>())
            {
                if (spanBox == null)
                {
                    continue;
                }
                bool processLayoutBox = true;
                // Formatting symbol boxes are skipped unless their symbol is Flowin.
                if (spanBox is FormattingSymbolLayoutBox formattingSymbolLayoutBox)
                {
                    processLayoutBox = false;
                    if (formattingSymbolLayoutBox.FormattingSymbol == FormattingSymbolType.Flowin)
                    {
                        processLayoutBox = true;
                    }
                }
                if (!processLayoutBox)
                {
                    continue;
                }
                Span span = spanBox.AssociatedSpan;
                Color highlightColor = span.HighlightColor;

                // A fully transparent highlight color (alpha 0) draws nothing.
                if (highlightColor.A != 0)
                {
                    RectangleF spanRectangle = PdfHelper.GetPageRelativeRectangle(spanBox);

                    // The fill uses white blended with the highlight color rather than the raw
                    // color.
                    writer.FillRectangle(Colors.White.Blend(span.HighlightColor), spanRectangle);
                }
            }
        }

        private void ExportInlineUIContainer(UIElementLayoutBox uiElementLayoutBox, PdfContentsWriter writer)
        {
            // UI containers become images only in Image export mode; in any other mode they are
            // not drawn, and a null image from the pool is also skipped.
            if (this.exportSettings.InlineUIContainersExportMode == PdfInlineUIContainersExportMode.Image)
            {
                InlineUIContainer uiContainer = uiElementLayoutBox.AssociatedUIElementInline;
                PdfImage pdfImage = this.imagePool.GetImage(uiContainer);

                if (pdfImage != null)
                {
                    writer.DrawImage(pdfImage, PdfHelper.GetPageRelativeRectangle(uiElementLayoutBox));
                }
            }
        }

        private void ExportFloatingUIContainer(FloatingBlockLayoutBox floatingBlockLayoutBox, PdfContentsWriter writer)
        {
            // Same rule as inline containers but driven by the floating-container setting; a
            // floating block that is not a FloatingUIContainer is ignored.
            if (this.exportSettings.FloatingUIContainersExportMode == PdfInlineUIContainersExportMode.Image)
            {
                FloatingUIContainer uiContainer = floatingBlockLayoutBox.AssociatedFloatingBlock as FloatingUIContainer;
                if (uiContainer != null)
                {
                    PdfImage pdfImage = this.imagePool.GetImage(uiContainer);

                    if (pdfImage != null)
                    {
                        writer.DrawImage(pdfImage, PdfHelper.GetPageRelativeRectangle(floatingBlockLayoutBox));
                    }
                }
            }
        }

        /// <summary>
        /// Works on a deep copy so that setting the padding and laying out don't touch the
        /// section's real header or footer body. Layout runs before PrepareAsHeaderFooter and again
        /// after it, so the returned copy is arranged for whatever state that call leaves it in.
        /// </summary>
        private RadDocument PrepareHeaderFooterBody(SectionLayoutBox sectionBox, RadDocument document, SizeF measureSize, Padding pageMargins)
        {
            RadDocument copy = document.CreateDeepCopy(true);
            copy.FlowModePadding = pageMargins;
            copy.Measure(measureSize);
            copy.Arrange(new RectangleF(new PointF(0, 0), measureSize));

            copy.PrepareAsHeaderFooter(sectionBox);

            copy.Measure(measureSize);
            copy.Arrange(new RectangleF(new PointF(0, 0), measureSize));
            return copy;
        }

        private void ExportHeadersAndFooters(SectionLayoutBox sectionBox, PdfContentsWriter writer)
        {
            Section section = sectionBox.AssociatedSection;
            Header header = sectionBox.GetHeader();
            Footer footer = sectionBox.GetFooter();

            // A header or footer may be at most the page height divided by
            // HeaderFooterMaxHeightRatio; for example, a 1000-unit page with a ratio of 4 allows
            // 250.
            SizeF headerFooterSizeLimit = new Size(section.ActualPageSize.Width,
                section.ActualPageSize.Height / SectionLayoutBox.HeaderFooterMaxHeightRatio).ToSizeF();

            RadDocument headerCopy = null;
            // Without a header body, the top page margin is used as the header height; the footer
            // falls back to the bottom margin in the same way.
            double headerTop = section.ActualPageMargin.Top;
            if (header.Body != null)
            {
                headerCopy = this.PrepareHeaderFooterBody(sectionBox, header.Body, headerFooterSizeLimit, sectionBox.GetHeaderContentMargins());
                headerTop = Math.Min(headerFooterSizeLimit.Height, headerCopy.DesiredSize.Height);
            }

            RadDocument footerCopy = null;
            double footerBottom = section.ActualPageMargin.Bottom;
            if (footer.Body != null)
            {
                footerCopy = this.PrepareHeaderFooterBody(sectionBox, footer.Body, headerFooterSizeLimit, sectionBox.GetFooterContentMargins());
                footerBottom = Math.Min(headerFooterSizeLimit.Height, footerCopy.DesiredSize.Height);
            }

            double x = 0;
            // The footer copy is laid out from the origin, and this offset, whose magnitude is the
            // page height less the footer height, moves it into place. For a 1000-unit page with a
            // 100-unit header and an 80-unit footer, the Y is -920 and pageBodyHeight is 920 - 100
            // = 820.
            Point footerTranslate = new Point(x, -section.ActualPageSize.Height + footerBottom);
            double pageBodyMargin = headerTop;
            double pageBodyHeight = -headerTop - footerTranslate.Y;
            if (this.exportSettings.DrawPageBodyBackground)
            {
                // When the header and footer together fill the page, the height is zero or
                // negative and no background is drawn.
                if (pageBodyHeight > 0)
                {
                    writer.FillRectangle(Colors.White, new Rect(0, pageBodyMargin, section.ActualPageSize.Width, pageBodyHeight));
                }
            }

            // The watermark is painted after the body background and before the header, footer and
            // section content, so all of those cover it.
            this.DrawWatermark(header, sectionBox, writer);

            if (headerCopy != null)
            {
                // Each block runs inside its own pushed writer state, so the footer's translation
                // is undone before anything later is drawn.
                using (writer.PushState())
                {
                    foreach (SectionLayoutBox layoutBox in headerCopy.DocumentLayoutBox.ChildLayoutBoxes)
                    {
                        this.ExportSectionLayoutBox(layoutBox, writer);
                    }
                }
            }

            if (footerCopy != null)
            {
                using (writer.PushState())
                {
                    writer.Translate(footerTranslate);
                    foreach (SectionLayoutBox layoutBox in footerCopy.DocumentLayoutBox.ChildLayoutBoxes)
                    {
                        this.ExportSectionLayoutBox(layoutBox, writer);
                    }
                }
            }
        }

        /// <summary>
        /// Paints one section in back-to-front order: floating images set behind text, text
        /// highlights, table backgrounds, cell backgrounds, paragraph backgrounds, table borders,
        /// then bullets, text and inline images, and last the remaining floating images and
        /// floating UI containers. Each later step draws over the earlier ones, so moving a loop
        /// changes what is visible.
        /// </summary>
        private void ExportSectionLayoutBox(SectionLayoutBox sectionBox, PdfContentsWriter writer)
        {
            foreach (FloatingBlockLayoutBox floatingBlockLayoutBox in sectionBox.LayoutBoxIterator<FloatingBlockLayoutBox>())
            {
                if (floatingBlockLayoutBox.AssociatedFloatingBlock is FloatingImageBlock)
                {
                    FloatingImageBlock floatingImage = (FloatingImageBlock)floatingBlockLayoutBox.AssociatedFloatingBlock;
                    if (floatingImage.WrappingStyle == WrappingStyle.BehindText)
                    {
                        this.ExportImage(floatingBlockLayoutBox, floatingImage.ImageInline, writer);
                    }
                }
            }

            this.ExportPageHighlights(sectionBox, writer);

            foreach (TableLayoutBox tableLayoutBox in sectionBox.LayoutBoxIterator<TableLayoutBox>())
            {
                RectangleF tableRectangle = PdfHelper.GetPageRelativeRectangle(tableLayoutBox);
                Color background = tableLayoutBox.AssociatedTable.Background;
                // Table, cell and paragraph backgrounds with alpha 0 are skipped.
                if (background.A != 0)
                {
                    writer.FillRectangle(tableLayoutBox.AssociatedTable.Background, tableRectangle);
                }
            }

            foreach (TableCellLayoutBox tableCellLayoutBox in sectionBox.LayoutBoxIterator<TableCellLayoutBox>())
            {
                RectangleF tableCellLayoutBoxRectangle = PdfHelper.GetPageRelativeRectangle(tableCellLayoutBox);
                Color background = tableCellLayoutBox.AssociatedTableCell.Background;
                if (background.A != 0)
                {
                    writer.FillRectangle(tableCellLayoutBox.AssociatedTableCell.Background, tableCellLayoutBoxRectangle);
                }
            }

            foreach (ParagraphLayoutBox paragraphLayoutBox in sectionBox.LayoutBoxIterator<ParagraphLayoutBox>())
            {
                RectangleF paragraphRectangle = PdfHelper.GetPageRelativeRectangle(paragraphLayoutBox);
                Color background = paragraphLayoutBox.AssociatedParagraph.Background;
                if (background.A != 0)
                {
                    writer.FillRectangle(paragraphLayoutBox.AssociatedParagraph.Background, paragraphRectangle);
                }
            }

            PdfTableBorderExporter tableBorderExporter = new PdfTableBorderExporter(this.exportSettings, sectionBox, writer);
            tableBorderExporter.ExportBorders();

            foreach (ParagraphLayoutBox paragraphLayoutBox in sectionBox.LayoutBoxIterator<ParagraphLayoutBox>())
            {
                if (paragraphLayoutBox.IsFirstBox)
                {
                    this.ProcessParagraphBullets(writer, paragraphLayoutBox.AssociatedParagraph);
                }

                foreach (LayoutBox containerLayoutBox in paragraphLayoutBox.ChildLayoutBoxes)
                {
                    if (containerLayoutBox is SpanLayoutBox)
                    {
                        SpanLayoutBox spanBox = (SpanLayoutBox)containerLayoutBox;

                        // Formatting symbol boxes still go to both decorators even though their
                        // text is not drawn, and the underline is registered before the text while
                        // the strikethrough is registered after it.
                        this.underlineDecorator.AddSpanBox(writer, spanBox);
                        if (!(containerLayoutBox is FormattingSymbolLayoutBox))
                        {
                            this.ExportSpan(spanBox, writer);
                        }
                        this.strikethroughDecorator.AddSpanBox(writer, spanBox);
                    }
                    else if (containerLayoutBox is ImageLayoutBox)
                    {
                        this.ExportImage((ImageLayoutBox)containerLayoutBox, (ImageInline)containerLayoutBox.AssociatedDocumentElement, writer);
                    }
                    else if (containerLayoutBox is UIElementLayoutBox)
                    {
                        this.ExportInlineUIContainer((UIElementLayoutBox)containerLayoutBox, writer);
                    }
                    else
                    {
                        //Some other LayoutBox, do nothing
                    }
                }
            }

            foreach (FloatingBlockLayoutBox floatingBlockLayoutBox in sectionBox.LayoutBoxIterator<FloatingBlockLayoutBox>())
            {
                if (floatingBlockLayoutBox.AssociatedFloatingBlock is FloatingImageBlock)
                {
                    FloatingImageBlock floatingImage = (FloatingImageBlock)floatingBlockLayoutBox.AssociatedFloatingBlock;
                    if (floatingImage.WrappingStyle != WrappingStyle.BehindText)
                    {
                        this.ExportImage(floatingBlockLayoutBox, floatingImage.ImageInline, writer);
                    }
                }
                else if (floatingBlockLayoutBox.AssociatedFloatingBlock is FloatingUIContainer)
                {
                    this.ExportFloatingUIContainer(floatingBlockLayoutBox, writer);
                }
            }

            // The decorators are fields shared by all pages, so they are flushed at the end of
            // each section box to draw everything they collected for this section.
            this.underlineDecorator.FlushSpans(writer);
            this.strikethroughDecorator.FlushSpans(writer);
        }

        private void DrawWatermark(Header header, SectionLayoutBox sectionBox, PdfContentsWriter writer)
        {
            WatermarkType watermarkType = header.WatermarkSettings.Type;
            switch (watermarkType)
            {
                case WatermarkType.NoWatermark:
                    break;
                // The image watermark has its alpha capped at 128 before drawing and is centered
                // on the whole section box by ExportImage.
                case WatermarkType.ImageWatermark:
                    {
                        WatermarkImageSettings imageSettings = header.WatermarkSettings.ImageSettings;

                        //Set transparency
                        var transparentBitmap = SetImageAlpha(imageSettings, 128);
                        var imageInline = new ImageInline(transparentBitmap.Bitmap);

                        this.ExportImage(sectionBox, imageInline, writer);
                        break;
                    }
                case WatermarkType.TextWatermark:
                    {
                        WatermarkTextSettings textSettings = header.WatermarkSettings.TextSettings;
                        this.ExportText(sectionBox, textSettings, writer);
                        break;
                    }
            }
        }

        /// <summary>
        /// Centers the image at its own width and height on the layout box's center instead of
        /// stretching it to the box, then rotates it by its RotateAngle. For a box at (0, 0, 600,
        /// 800) and a 200×100 image, the drawing rectangle is (200, 350, 200, 100).
        /// </summary>
        private void ExportImage(LayoutBox layoutBox, IImageDocumentElement image, PdfContentsWriter writer)
        {
            PdfImage pdfImage = this.imagePool.GetImage(image);

            if (pdfImage != null)
            {
                RectangleF imageRectangle = PdfHelper.GetPageRelativeRectangle(layoutBox);
                PointF boxCenter = imageRectangle.Center;
                float imageWidth = (float)image.Width;
                float imageHeight = (float)image.Height;
                RectangleF watermarkRectangle = new RectangleF(boxCenter.X - imageWidth / 2f,
                    boxCenter.Y - imageHeight / 2f, imageWidth, imageHeight);
                writer.DrawRotatedImage(pdfImage, watermarkRectangle, image.RotateAngle);
            }
        }

        /// <summary>
        /// All of the rotation and translation below happen inside a pushed state, so they don't
        /// carry over to the header, footer and body drawn afterwards.
        /// </summary>
        private void ExportText(SectionLayoutBox sectionBox, WatermarkTextSettings textSettings, PdfContentsWriter writer)
        {
            using (writer.PushState())
            {
                RectangleF sectionRect = PdfHelper.GetPageRelativeRectangle(sectionBox);

                SizeF measuredSize = RadTextMeasurer.Measure(textSettings.Text, textSettings.FontSize, textSettings.FontFamily).Size;
                Size textSize = measuredSize.ToSize();

                // Rotation is about the section's center, and the translation is applied after it.
                // For a 600×800 section and 200×50 text, the offset is (200, -375): half the spare
                // width and the negated half of the spare height.
                writer.Rotate(sectionRect.Center.ToPoint(), textSettings.RotateAngle);

                writer.Translate(new Point((sectionRect.Width - textSize.Width) / 2, -(sectionRect.Height - textSize.Height) / 2));

                // Opacity (0 to 1) is scaled to 0 to 255, and the foreground is then blended
                // toward white rather than made transparent.
                Color foreground = this.GetAlphaColor(textSettings.ForegroundColor, textSettings.Opacity * 255);

                PdfFontKey defaultFontKey = new PdfFontKey(textSettings.FontFamily.Source);

                RectangleF spanRect = PdfHelper.GetPageRelativeRectangle(sectionBox);
                Point location = spanRect.Location.ToPoint();

                // Text runs start from the section's page-relative top-left corner; the rotation
                // and translation above move them into place.
                foreach (PdfText pdfText in this.SplitText(textSettings.Text, defaultFontKey, textSettings.FontSize, location))
                {
                    writer.DrawString(foreground, pdfText.Location, this.fontPool.GetFont(pdfText), textSettings.FontSize, pdfText.Text);
                }
            }
        }

        /// <summary>
        /// Mixes the color with white in proportion to alpha/255 and leaves the color's own alpha
        /// channel unchanged. With alpha 127.5, a channel of 0 becomes 127.5, truncated to 127, and
        /// a channel of 255 stays 255.
        /// </summary>
        public Color GetAlphaColor(Color color, double alpha)
        {
            double fAlpha = alpha / 255D;

            double fBetaAlpha = 1 - fAlpha;

            color.R = (byte)((color.R * fAlpha) + (255 * fBetaAlpha));
            color.G = (byte)((color.G * fAlpha) + (255 * fBetaAlpha));
            color.B = (byte)((color.B * fAlpha) + (255 * fBetaAlpha));

            return color;
        }

        /// <summary>
        /// Headers, footers and the watermark are drawn before the body, so body content paints
        /// over them.
        /// </summary>
        private void ExportPage(SectionLayoutBox sectionBox, PdfContentsWriter writer)
        {
            this.ExportHeadersAndFooters(sectionBox, writer);
            this.ExportSectionLayoutBox(sectionBox, writer);
        }

        #endregion

        #region Methods (Private)

        /// <summary>
        /// Lazily splits text into runs of consecutive characters that share a font, starting a run
        /// in a fallback font for characters the default font lacks. Each time a run is yielded, it
        /// is measured with its own font at fontSize and the X location moves on by its width.
        /// Tracing "aβc" with β missing from the default font: "a" builds up; β yields "a" in the
        /// default font and picks a fallback; c yields "β" in the fallback font; at the end, "c" is
        /// yielded in the default font.
        /// </summary>
        private IEnumerable<PdfText> SplitText(string text, PdfFontKey defaultFontKey, double fontSize, Point location)
        {
            PdfFontKey activeFontKey = null;
            StringBuilder stringBuilder = new StringBuilder();

            foreach (char ch in text)
            {
                bool defaultFontContainsCharacter = this.fontPool.IsCharacterInFont(defaultFontKey, ch);
                if (defaultFontContainsCharacter)
                {
                    // A character in the default font ends any open fallback run, which is yielded
                    // and measured before the default run restarts.
                    if (activeFontKey != null)
                    {
                        yield return new PdfText(activeFontKey, stringBuilder.ToString(), location);

                        SizeF measuredSize = RadTextMeasurer.Measure(stringBuilder.ToString(), fontSize, new FontFamily(activeFontKey.FontFamily), activeFontKey.FontWeight, activeFontKey.FontStyle).Size;
                        location.X += measuredSize.Width;

                        activeFontKey = null;
                        stringBuilder.Clear();
                    }
                }
                else
                {
                    // A pending default-font run is yielded before the first character that needs
                    // a fallback.
                    if (activeFontKey == null && stringBuilder.Length > 0)
                    {
                        yield return new PdfText(defaultFontKey, stringBuilder.ToString(), location);

                        SizeF measuredSize = RadTextMeasurer.Measure(stringBuilder.ToString(), fontSize, new FontFamily(defaultFontKey.FontFamily), defaultFontKey.FontWeight, defaultFontKey.FontStyle).Size;
                        location.X += measuredSize.Width;

                        stringBuilder.Clear();
                    }

                    // A new fallback is looked up only when there is no fallback run yet or the
                    // current fallback also lacks this character; that case first yields the
                    // current fallback run.
                    if (activeFontKey == null || !this.fontPool.IsCharacterInFont(activeFontKey, ch))
                    {
                        if (activeFontKey != null && stringBuilder.Length > 0)
                        {
                            yield return new PdfText(activeFontKey, stringBuilder.ToString(), location);

                            SizeF fallbackSize = RadTextMeasurer.Measure(stringBuilder.ToString(), fontSize, new FontFamily(activeFontKey.FontFamily), activeFontKey.FontWeight, activeFontKey.FontStyle).Size;
                            location.X += fallbackSize.Width;

                            stringBuilder.Clear();
                        }

                        // The fallback key keeps the default font's style and weight; only the
                        // family comes from FindFallback.
                        activeFontKey = new PdfFontKey(this.fontPool.FindFallback(ch), defaultFontKey.FontStyle, defaultFontKey.FontWeight);
                    }
                }
                stringBuilder.Append(ch);
            }

            // The last run is always yielded, even when the builder is empty, so empty input
            // produces one run with empty text.
            if (activeFontKey == null)
            {
                yield return new PdfText(defaultFontKey, stringBuilder.ToString(), location);
            }
            else
            {
                yield return new PdfText(activeFontKey, stringBuilder.ToString(), location);
            }
        }

        #endregion

        #endregion
    }
}
