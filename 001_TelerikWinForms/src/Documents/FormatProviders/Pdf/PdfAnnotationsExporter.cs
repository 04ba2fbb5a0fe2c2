/*
 * Builds PDF link and comment annotations from the inline layout boxes of one section at a time. A
 * hyperlink start marker opens a run, and the inlines that follow are collected for as long as
 * they stay on the same line. When the line changes or the end marker arrives, the collected boxes
 * are merged into one rectangle and flushed as a link annotation, so a link that wraps onto three
 * lines yields three annotations. Anchor links point to the page and position of their bookmark,
 * and other links become web links. The open hyperlink is kept between ProcessSection calls, so a
 * link still open at the end of a section continues in the next section.
 */
using System.Linq;
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf
{
    internal class PdfAnnotationsExporter
    {
        private PdfExportSettings exportSettings;

        private RadDocument document = new RadDocument();
        /// <summary>
        /// Maps each section layout box to its PDF page so that bookmark targets can be resolved to
        /// a page.
        /// </summary>
        private Dictionary<SectionLayoutBox, PdfPage> pages;

        /// <summary>
        /// Line of the most recently collected inline; a change of line ends the current run.
        /// </summary>
        private ParagraphLineInfo currentLineInfo;
        /// <summary>
        /// Hyperlink start of the open run, or null outside any link.
        /// </summary>
        private HyperlinkRangeStart currentRangeStart;
        /// <summary>
        /// Boxes of the current run on a single line; Flush consumes them.
        /// </summary>
        private List<InlineLayoutBox> currentInlines;
        /// <summary>
        /// Annotations gathered for the section being processed.
        /// </summary>
        private List<PdfAnnotation> currentAnnotations;
        private TxtFormatProvider txtFormatProvider;

        public PdfAnnotationsExporter(PdfExportSettings exportSettings, RadDocument document, Dictionary<SectionLayoutBox, PdfPage> pages)
        {
            this.exportSettings = exportSettings;
            this.document = document;
            this.pages = pages;

            this.currentInlines = new List<InlineLayoutBox>();
            this.currentAnnotations = new List<PdfAnnotation>();
            this.txtFormatProvider = new TxtFormatProvider();
        }

        private void Flush(SectionLayoutBox sectionBox)
        {
            // Without an open link nothing is emitted, and the collected boxes are left in place.
            if (currentInlines.Count == 0 || currentRangeStart == null)
            {
                return;
            }

            var rectangles = this.currentInlines.Select(inline => PdfHelper.GetPageRelativeRectangle(inline)).ToArray();
            // Left comes from the first box and right from the last, so the boxes must be in
            // reading order. For example, boxes spanning 10..40 (top 100, bottom 112) and 40..90
            // (top 98, bottom 114) give a rectangle at 10, 98 with width 80 and height 16.
            var left = rectangles[0].Left;
            var top = rectangles.Select(r => r.Top).Min();
            var right = rectangles[rectangles.Length - 1].Right;
            var bottom = rectangles.Select(r => r.Bottom).Max();

            var pageSize = sectionBox.AssociatedSection.ActualPageSize;
            var rectangle = new RectangleF(left, top, right - left, bottom - top);

            PdfLinkAnnotation currentAnnotation = null;

            if (currentRangeStart.HyperlinkInfo.IsAnchor)
            {
                // For anchors, NavigateUri holds the bookmark name; if no bookmark has that name,
                // no annotation is made but the run is still cleared.
                var bookmark = document.GetBookmarkByName(currentRangeStart.HyperlinkInfo.NavigateUri);

                if (bookmark != null)
                {
                    var height = ((InlineLayoutBox)bookmark.FirstLayoutBox).LineInfo.Height;
                    var section = PdfHelper.GetParentSectionLayoutBox(bookmark.FirstLayoutBox);
                    // Throws KeyNotFoundException if the target's section has no page in the map.
                    var page = this.pages[section];

                    var r = PdfHelper.GetPageRelativeRectangle(bookmark.FirstLayoutBox);
                    // The target is placed one line height above the top of the bookmark's first
                    // box.
                    var location = new PointF(r.Left, r.Top - height);
                    currentAnnotation = new PdfBookmarkLinkAnnotation(page, location, pageSize, rectangle);
                }
            }
            else
            {
                currentAnnotation = new PdfWebLinkAnnotation(currentRangeStart.HyperlinkInfo.NavigateUri, pageSize, rectangle);
            }

            if (currentAnnotation != null)
            {
                currentAnnotations.Add(currentAnnotation);
            }

            // Cleared even when no annotation was created, so each run is used at most once.
            currentInlines.Clear();
        }

        private void ExportComment(SectionLayoutBox sectionBox, CommentRangeStart rangeStart)
        {
            // Requires the comment's first layout box to be an inline box.
            var lineInfo = ((InlineLayoutBox)rangeStart.FirstLayoutBox).LineInfo;

            var rectangle = PdfHelper.GetPageRelativeRectangle(rangeStart.FirstLayoutBox);
            var pageSize = sectionBox.AssociatedSection.ActualPageSize;

            // A marker 20 units wide and one line high, whose bottom lines up with the bottom of
            // the comment start's box.
            var commentRect = new RectangleF(rectangle.Left, rectangle.Bottom - lineInfo.Height, 20f, lineInfo.Height);
            var commentRangeEnd = (CommentRangeEnd)rangeStart.End;

            // The comment body is exported as plain text through the TXT provider.
            var txt = this.txtFormatProvider.Export(commentRangeEnd.Comment.Body);
            var annotation = new PdfTextAnnotation(txt, PdfTextAnnotationType.Comment, pageSize, commentRect);

            if (!string.IsNullOrEmpty(commentRangeEnd.Comment.Author))
            {
                // A non-empty author replaces the Text value that the constructor set.
                annotation.Text = commentRangeEnd.Comment.Author;
            }

            currentAnnotations.Add(annotation);
        }

        public PdfAnnotation[] ProcessSection(SectionLayoutBox sectionBox)
        {
            foreach (var inline in sectionBox.LayoutBoxIterator<InlineLayoutBox>())
            {
                // Marker boxes are handled here and never reach the run-collection code below.
                if (inline is AnnotationMarkerLayoutBox)
                {
                    var inlineModel = inline.AssociatedInline;

                    if (inlineModel is HyperlinkRangeStart)
                    {
                        // The start marker itself begins the run, so the link rectangle starts at
                        // the marker's position.
                        this.currentInlines.Add(inline);
                        this.currentRangeStart = (HyperlinkRangeStart)inline.AssociatedInline;
                        this.currentLineInfo = inline.LineInfo;
                    }
                    else if (inlineModel is HyperlinkRangeEnd)
                    {
                        // The end marker is added before the flush so that the rectangle reaches
                        // it.
                        this.currentInlines.Add(inline);

                        Flush(sectionBox);

                        this.currentRangeStart = null;
                        this.currentLineInfo = null;
                    }
                    else if (inlineModel is CommentRangeStart && exportSettings.CommentsExportMode == PdfCommentsExportMode.NativePdfAnnotations)
                    {
                        // Comments are exported only when the settings ask for native PDF
                        // annotations.
                        ExportComment(sectionBox, (CommentRangeStart)inlineModel);
                    }

                    continue;
                }

                if (this.currentRangeStart != null)
                {
                    // A new line closes the previous line's run; a link split over two lines
                    // yields two annotations.
                    if (inline.LineInfo != this.currentLineInfo)
                    {
                        Flush(sectionBox);
                    }

                    this.currentLineInfo = inline.LineInfo;
                    this.currentInlines.Add(inline);
                }
            }

            // Emits whatever the open link collected before the end of the section.
            this.Flush(sectionBox);
            this.currentLineInfo = null;

            // The list is copied and then cleared, so each call returns only its own section's
            // annotations.
            var result = currentAnnotations.ToArray();
            this.currentAnnotations.Clear();
            return result;
        }
    }
}
