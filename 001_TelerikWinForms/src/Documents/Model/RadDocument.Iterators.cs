/*
 * Two lazy iterators over a document: one yields the content documents attached to its comment,
 * footnote and endnote ranges, and the other yields the sections covered by the current selection.
 * When nothing is selected, the second yields only the section holding the caret. Sections are
 * found through layout, by walking from paragraph layout boxes up to their section boxes.
 */
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Markup;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.FormatProviders.Pdf;
using Telerik.WinForms.Documents.FormatProviders.Rtf;
using Telerik.WinForms.Documents.FormatProviders.Txt;
using Telerik.WinForms.Documents.FormatProviders.Xaml;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model
{
    public partial class RadDocument : DocumentElement, ISupportShouldSerialize, ISupportInitialize, INotifyPropertyChanged
    {
        /// <summary>
        /// Yields comment contents first, then footnotes, then endnotes, one document per range
        /// end; only the given document's own ranges are visited, not ranges inside the yielded
        /// contents.
        /// </summary>
        private IEnumerable<RadDocument> GetAllDocumentElements(RadDocument document)
        {
            foreach (CommentRangeEnd item in document.CommentRanges.EnumerateRangeEnds())
            {
                yield return item.RelatedComment.Content;
            }

            foreach (NoteRangeEndBase item in document.FootnoteRanges.EnumerateRangeEnds())
            {
                yield return item.RelatedNote.Content;
            }

            foreach (NoteRangeEndBase item in document.EndnoteRanges.EnumerateRangeEnds())
            {
                yield return item.RelatedNote.Content;
            }
        }

        private IEnumerable<Section> EnumerateSelectedSections()
        {
            if (this.Selection.IsEmpty)
            {
                // With an empty selection the caret's current section box supplies the single
                // result.
                yield return this.CaretPosition.GetCurrentSectionBox().AssociatedSection;
            }
            else
            {
                ParagraphLayoutBox startParagraphBox = null, endParagraphBox = null;
                Section sectionStart = null, sectionEnd = null, sectionTraverse = null;
                foreach (SelectionRange selectionRange in this.Selection.Ranges)
                {
                    startParagraphBox = selectionRange.StartPosition.GetCurrentParagraphBox();
                    endParagraphBox = selectionRange.EndPosition.GetCurrentParagraphBox();

                    var tempContainer = startParagraphBox.Parent;
                    // Climbs the layout tree from the paragraph box until a section box is
                    // reached, so every paragraph box must have a section box ancestor.
                    while (!(tempContainer is SectionLayoutBox))
                        tempContainer = tempContainer.Parent;
                    sectionStart = (Section)tempContainer.AssociatedDocumentElement;

                    tempContainer = endParagraphBox.Parent;
                    while (!(tempContainer is SectionLayoutBox))
                        tempContainer = tempContainer.Parent;
                    sectionEnd = (Section)tempContainer.AssociatedDocumentElement;

                    if (sectionStart == sectionEnd)
                    {
                        yield return sectionEnd;
                        continue;
                    }

                    sectionTraverse = sectionStart;
                    // Walks forward through siblings, so the end section must follow the start; a
                    // range from section 2 to 4 yields 2 and 3 here, then 4 below. A section
                    // covered by several ranges is yielded once per range.
                    while (sectionTraverse != sectionEnd)
                    {
                        yield return sectionTraverse;
                        sectionTraverse = (Section)sectionTraverse.NextSibling;
                    }

                    yield return sectionEnd;
                }
            }
        }
    }
}
