/*
 * Lays transparent rectangles over visible revised text and attaches a tooltip naming the
 * revision's author and date, plus the changed text or formatting. UpdateUIViewPortOverride walks
 * the visible inline boxes line by line. Boxes inside one revision range on the same line share
 * one rectangle spanning the first to the last box, while formatting-only revisions get one
 * rectangle per box. The rectangles are Path objects taken from the object pool and registered
 * through AddPooledDecorationElement, so the base class Clear resets them with
 * ResetPooledElementProperties and returns them to the pool.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents;

namespace Telerik.WinForms.Documents.UI.Layers.Revisions
{
    public class RevisionsToolTipLayer : PooledDecorationUILayerBase
    {
        /// <summary>
        /// Caches the tooltip text of each revision range for one update, so a range spanning
        /// several lines is selected and formatted once; it is emptied at the start of every
        /// update.
        /// </summary>
        readonly Dictionary<RevisionRangeStart, string> toolTips;
        public RevisionsToolTipLayer(ObjectPool objectPool)
            : base(objectPool)
        {
            this.toolTips = new Dictionary<RevisionRangeStart, string>();
        }

        #region Properties

        public override string Name
        {
            get { return DefaultUILayers.ToolTipLayer; }
        }

        #endregion

        #region Methods

        private void AddToolTipElementForInlineLayoutBox(InlineLayoutBox layoutBox)
        {
            if (layoutBox == null || layoutBox.AssociatedInline == null)
            {
                return;
            }

            Path toolTipHolder = this.CreatePathFromInlineLayoutBox(layoutBox);

            this.SetToolTipForInline(toolTipHolder, layoutBox.AssociatedInline);

            this.AddPooledDecorationElement(toolTipHolder);
        }

        /// <summary>
        /// Only the first and last boxes set the rectangle's width, so the boxes must be in layout
        /// order and on one line; an empty list adds nothing.
        /// </summary>
        private void AddToolTipElementForRevisionRange(RevisionRangeStart start, IEnumerable<InlineLayoutBox> changesInRange)
        {
            if (changesInRange.Count() == 0)
            {
                return;
            }
            Path toolTipHolder = this.CreatePathFromInlineLayoutBoxes(changesInRange.First(), changesInRange.Last());
            this.SetToolTipForInline(toolTipHolder, start);

            this.AddPooledDecorationElement(toolTipHolder);
        }

        private Path CreatePathFromInlineLayoutBoxes(InlineLayoutBox start, InlineLayoutBox end)
        {
            Path toolTipHolder = this.GetElementFromPool<Path>();
            toolTipHolder.Fill = new System.Drawing.SolidBrush(Colors.Transparent);

            // Example: a start box spanning 40–60 and an end box spanning 100–130 give x 40 and
            // width 90; the top and height come from the start box's line.
            float x = (float)Math.Min(start.BoundingRectangle.Left, end.BoundingRectangle.Left);
            var width = Math.Max(start.BoundingRectangle.Right, end.BoundingRectangle.Right) - x;
            toolTipHolder.Data = new RectangleGeometry() { Rect = new Rect(x, DocumentPositionLocationHelper.GetLineY(start.LineInfo.FirstInlineBox), width, start.LineInfo.Height) };

            return toolTipHolder;
        }

        private Path CreatePathFromInlineLayoutBox(InlineLayoutBox layoutBox)
        {
            Path toolTipHolder = this.GetElementFromPool<Path>();
            toolTipHolder.Fill = new System.Drawing.SolidBrush(Colors.Transparent);

            toolTipHolder.Data = new RectangleGeometry()
            {
                Rect = new Rect(layoutBox.BoundingRectangle.Left, DocumentPositionLocationHelper.GetLineY(layoutBox.LineInfo.FirstInlineBox), layoutBox.BoundingRectangle.Width, layoutBox.LineInfo.Height)
            };
            return toolTipHolder;
        }

        /// <summary>
        /// Range starts get a header of author and date ending in inserted or deleted, or an empty
        /// header for any other range kind. The header is followed by the range's whole text,
        /// selected through a new DocumentSelection and wrapped, and the result is cached per
        /// range. Other inlines get a formatted header followed by the revealed revision
        /// formatting, rebuilt on every call.
        /// </summary>
        private string GetToolTipText(Inline inline)
        {
            string text;
            if (inline is RevisionRangeStart)
            {
                if ( !this.toolTips.TryGetValue((RevisionRangeStart)inline, out text))
                {
                    string changeText;
                    if (inline is InsertRangeStart)
                    {
                        changeText = string.Format("{0}, {1} inserted:", ((InsertRangeStart)inline).RevisionInfo.Author, ((InsertRangeStart)inline).RevisionInfo.Date);
                    }
                    else if (inline is DeleteRangeStart)
                    {
                        changeText = string.Format("{0}, {1} deleted:", ((DeleteRangeStart)inline).RevisionInfo.Author, ((DeleteRangeStart)inline).RevisionInfo.Date);
                    }
                    else
                    {
                        changeText = "";
                    }
                    RadDocument document = inline.GetRootDocument();
                    DocumentSelection selection = new DocumentSelection(document);
                    selection.SelectAnnotationRange((AnnotationRangeStart)inline);
                    string selectedText = selection.GetSelectedText();
                    text = changeText + Environment.NewLine + UIHelper.WrapToolTipMessage(selectedText);
                    this.toolTips[(RevisionRangeStart)inline] = text;
                }

                return text;
            }
            else
            {
                string formattingChangeText = string.Format("{0}, {1} formatted:", inline.RevisionInfo.Author, inline.RevisionInfo.Date);
                text = inline.Properties.RevealRevisionFormatting();
                return formattingChangeText + Environment.NewLine + text;
            }
        }

        private void SetToolTipForInline(Path toolTipHolder, Inline inline)
        {
            ToolTipService.SetToolTip(toolTipHolder, this.GetToolTipText(inline));
        }

        /// <summary>
        /// Finds the revision range that encloses the inline within its block container; the update
        /// loop treats a null result as not being inside any range.
        /// </summary>
        private RevisionRangeStart GetRevisionRangeStart(UILayerUpdateContext context, Inline inline)
        {
            return context.Presenter.Owner.Document.GetCurrentRevisionRangeInBlockContainer<RevisionRangeStart>(inline, true);
        }

        /// <summary>
        /// Only span boxes count toward a range's rectangle; formatting-symbol spans count too,
        /// except the paragraph mark.
        /// </summary>
        private bool IsValidInlineLayoutBox(InlineLayoutBox box)
        {
            if (box is SpanLayoutBox)
            {
                if (box.IsFormattingSymbol)
                {
                    SpanLayoutBox spanLayoutBox = (SpanLayoutBox)box;
                    return !spanLayoutBox.IsParagraphSymbol;
                }
                return true;
            }
            return false;
        }
        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            this.toolTips.Clear();

            var layoutBoxes = context.GetVisibleLayoutBoxes<InlineLayoutBox>().ToArray();
            //pack all layoutboxes in array and iterate them faster
            if (layoutBoxes.Length == 0)
            {
                return;
            }

            List<InlineLayoutBox> currentValidBoxes = new List<InlineLayoutBox>();
            RevisionRangeStart currentRevisionRange = null;
            ParagraphLineInfo lastInfo = null;
            // Branches are tried in order. A valid box on the same line inside an active range is
            // collected. The first box of a new line flushes the previous line's group and
            // re-reads the enclosing range from the document, so a range carrying over from the
            // previous line continues. Otherwise a start marker opens a range, an end marker
            // closes it, and a box with formatting revisions gets its own rectangle.
            for (int i = 0; i < layoutBoxes.Length; i++)
            {
                InlineLayoutBox layoutBox = layoutBoxes[i];
                Inline currentInline = layoutBox.AssociatedInline;

                //active revision and still in the same line
                if (currentRevisionRange != null && this.IsValidInlineLayoutBox(layoutBox) && layoutBox.LineInfo == lastInfo)
                {
                    currentValidBoxes.Add(layoutBox);
                }
                //We have revision range established but we just entered new line info so we create the tooltip
                else if (layoutBox.LineInfo != lastInfo)
                {
                    if (currentRevisionRange != null && currentValidBoxes.Count > 0)
                    {
                        this.AddToolTipElementForRevisionRange(currentRevisionRange, currentValidBoxes);
                    }

                    lastInfo = layoutBox.LineInfo;
                    currentRevisionRange = this.GetRevisionRangeStart(context, currentInline);
                    currentValidBoxes.Clear();
                    // With no enclosing range, a first box with formatting revisions is handled
                    // here, since the later branches are skipped for it.
                    if (currentRevisionRange != null && this.IsValidInlineLayoutBox(layoutBox))
                    {
                        currentValidBoxes.Add(layoutBox);
                    }
                    else if (currentRevisionRange == null && currentInline.Properties.HasRevisions)
                    {
                        //formatting revision on the first box of the line
                        this.AddToolTipElementForInlineLayoutBox(layoutBox);
                    }
                }
                else if (currentInline is RevisionRangeStart)
                {
                    currentRevisionRange = (RevisionRangeStart)currentInline;
                }
                else if (currentInline is RevisionRangeEnd)
                {
                    if (currentRevisionRange == null)
                    {
                        // When no range was active, the end marker's Start becomes the range and
                        // every valid box before it in the visible array, from index 0, is
                        // gathered.
                        currentRevisionRange = (RevisionRangeStart)((RevisionRangeEnd)currentInline).Start;
                        for (int j = 0; j < i; j++)
                        {
                            if (this.IsValidInlineLayoutBox(layoutBoxes[j]))
                            {
                                currentValidBoxes.Add(layoutBoxes[j]);
                            }
                        }
                    }
                    //Revision range ends in this line info, so we create the tooltip
                    this.AddToolTipElementForRevisionRange(currentRevisionRange, currentValidBoxes);

                    // Resetting here lets the next boxes on this line fall through to the marker
                    // and formatting branches.
                    currentRevisionRange = null;
                    currentValidBoxes.Clear();
                }
                else if (currentInline.Properties.HasRevisions)
                {
                    //formatting revision - no range markers in between
                    this.AddToolTipElementForInlineLayoutBox(layoutBox);
                }
            }

            //revision is still active - last in
            if (currentRevisionRange != null)
            {
                // A range still open after the last visible box is flushed with the boxes
                // collected on the last line.
                this.AddToolTipElementForRevisionRange(currentRevisionRange, currentValidBoxes);
            }
        }

        /// <summary>
        /// A reused Path must not keep an old rectangle, fill or tooltip; elements of other types
        /// are left as they are.
        /// </summary>
        protected override void ResetPooledElementProperties(object element)
        {
            if (element is Path)
            {
                Path path = (Path)element;
                path.Data = null;
                path.Fill = null;
                ToolTipService.SetToolTip(path, null);
            }
        }
        #endregion
    }
}
