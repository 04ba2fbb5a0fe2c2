/*
 * Adds footnote and endnote tracking for one section box on top of the block-container measure
 * state. Measuring registers notes into ordered lists, and any change marks the cached rectangles
 * invalid. The getters rebuild those rectangles lazily: footnotes are stacked upward from the
 * bottom page margin, and endnotes are stacked downward from EndNotesStartY. PageFaceSize, and
 * EndNotesStartY for endnotes, must be set before any getter runs, because the rebuild reads them.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Notes;

namespace Telerik.WinForms.Documents.Layout
{
    class SectionLayoutBoxMeasureContext : BlockContainerLayoutBoxMeasureContext
    {
        readonly SectionLayoutBox sectionLayoutBox;

        /// <summary>
        /// When false, the next footnote getter rebuilds every footnote rectangle; any register or
        /// unregister that changes the list sets it back to false.
        /// </summary>
        bool footnoteLayoutInfosValid = false;
        readonly List<FootnoteRangeStart> footnotes;
        readonly Dictionary<FootnoteRangeStart, NoteLayoutInfo> footnoteLayoutInfos;

        bool endnoteLayoutInfosValid = false;
        readonly Dictionary<EndnoteRangeStart, NoteLayoutInfo> endnoteLayoutInfos;
        readonly List<EndnoteRangeStart> endnotes;

        public float EndNotesStartY { get; set; }
        /// <summary>
        /// While this is above zero, RegisterFootnote ignores its calls, but UnregisterFootnote
        /// still removes notes.
        /// </summary>
        public int FootnoteRegistrationSuspendedCount { get; set; }
        public SizeF PageFaceSize { get; set; }

        public SectionLayoutBoxMeasureContext(SectionLayoutBox sectionLayoutBox)
        {
            this.footnoteLayoutInfos = new Dictionary<FootnoteRangeStart, NoteLayoutInfo>();
            this.endnoteLayoutInfos = new Dictionary<EndnoteRangeStart, NoteLayoutInfo>();

            this.footnotes = new List<FootnoteRangeStart>();
            this.endnotes = new List<EndnoteRangeStart>();

            this.sectionLayoutBox = sectionLayoutBox;
        }

        public override void Clear()
        {
            base.Clear();


            this.ClearNoteInfos();            
        }

        public void ClearNoteInfos()
        {
            this.footnoteLayoutInfosValid = false;
            this.footnotes.Clear();
            this.footnoteLayoutInfos.Clear();

            this.endnoteLayoutInfosValid = false;
            this.endnotes.Clear();
            this.endnoteLayoutInfos.Clear();

            // Resetting the start to 0 means endnotes stack from the top of the page until the
            // layout sets a new start.
            this.EndNotesStartY = 0;
        }

        /// <summary>
        /// NotesOffset is added once when any footnote is registered, and notes whose Note is null
        /// add nothing. For example, bodies 20 and 30 high give NotesOffset + 50. No rebuild
        /// happens here, so footnotes that have moved to another section box still count until a
        /// getter drops them.
        /// </summary>
        public float GetFootnotestHeight()
        {
            float result = footnotes.Count > 0 ? SectionLayoutBox.NotesOffset : 0;
            footnotes.ForEach(n =>
            {
                if (n.Note != null)
                {
                    result += n.Note.Body.DesiredSize.Height;
                }
            });
            return result;
        }

        /// <summary>
        /// This returns null for a note that was never registered.
        /// </summary>
        public NoteLayoutInfo GetFootnoteLayoutInfo(FootnoteRangeStart note)
        {
            this.EnsureFootnoteLayoutInfosValid();

            NoteLayoutInfo info = null;

            this.footnoteLayoutInfos.TryGetValue(note, out info);

            return info;
        }

        /// <summary>
        /// First drops footnotes that now belong to another section box. It then walks the list in
        /// reverse, so the last registered note sits lowest. With a page height of 1056, a bottom
        /// margin of 72 and notes A (20) then B (30): B gives currentY 102 and Y 954, then A gives
        /// currentY 122 and Y 934.
        /// </summary>
        void EnsureFootnoteLayoutInfosValid()
        {
            if (!this.footnoteLayoutInfosValid)
            {
                this.RemoveFootnotesNotOnPage();

                Section section = this.sectionLayoutBox.AssociatedSection;
                Padding bodyMargin = this.sectionLayoutBox.GetPageMarginForLayoutMode();
                SizeF pageFaceSize = this.PageFaceSize;

                // The width comes from PageFaceSize, but the vertical position uses the section's
                // ActualPageSize height.
                float width = pageFaceSize.Width;

                float bottomPageMargin = this.sectionLayoutBox.CalculateFinalBottomPageMargin();
                float currentY = bottomPageMargin;

                foreach (FootnoteRangeStart noteRangeStart in this.footnotes.AsEnumerable().Reverse())
                {
                    NoteLayoutInfo info = new NoteLayoutInfo(this.sectionLayoutBox);

                    RectangleF boundingRectangle = new RectangleF();
                    boundingRectangle.Width = width;
                    boundingRectangle.Height = noteRangeStart.Note.Body.DesiredSize.Height;
                    currentY += boundingRectangle.Height;
                    boundingRectangle.X = bodyMargin.Left;
                    boundingRectangle.Y = section.ActualPageSize.Height - currentY;
                    info.BoundingRectangle = boundingRectangle;

                    this.footnoteLayoutInfos[noteRangeStart] = info;
                }

                this.footnoteLayoutInfosValid = true;
            }
        }

        /// <summary>
        /// It iterates over a copy, because UnregisterFootnote changes the list during the loop.
        /// </summary>
        void RemoveFootnotesNotOnPage()
        {
            foreach (FootnoteRangeStart noteRangeStart in this.footnotes.ToList())
            {
                if (noteRangeStart.GetCurrentSectionBox() != this.sectionLayoutBox)
                {
                    this.UnregisterFootnote(noteRangeStart);
                }
            }
        }

        /// <summary>
        /// Duplicates are ignored, and registration order decides the stacking order of the
        /// footnotes.
        /// </summary>
        public void RegisterFootnote(FootnoteRangeStart note)
        {
            if (this.FootnoteRegistrationSuspendedCount > 0)
            {
                return;
            }

            if (!this.footnotes.Contains(note))
            {
                this.footnotes.Add(note);
                this.footnoteLayoutInfosValid = false;
            }
        }

        public void UnregisterFootnote(FootnoteRangeStart note)
        {
            if (this.footnotes.Contains(note))
            {
                this.footnotes.Remove(note);
                this.footnoteLayoutInfosValid = false;
            }
        }

        /// <summary>
        /// Rebuilding first means the returned live list no longer holds footnotes that moved to
        /// another section box.
        /// </summary>
        public IEnumerable<FootnoteRangeStart> GetFootnotes()
        {
            this.EnsureFootnoteLayoutInfosValid();
            return this.footnotes;
        }

        public IEnumerable<EndnoteRangeStart> GetEndnotes()
        {
            this.EnsureEndnoteLayoutInfosValid();
            return this.endnotes;
        }

        /// <summary>
        /// Endnotes are stacked downward in registration order, with no check that they are on this
        /// page. For example, EndNotesStartY 500 with heights 40 and 60 gives Y values of 500 and
        /// 540.
        /// </summary>
        void EnsureEndnoteLayoutInfosValid()
        {
            if (!this.endnoteLayoutInfosValid)
            {
                Padding bodyMargin = this.sectionLayoutBox.GetPageMarginForLayoutMode();
                SizeF pageFaceSize = this.PageFaceSize;

                float width = pageFaceSize.Width;
              
                float currentY = EndNotesStartY;

                foreach (EndnoteRangeStart noteRangeStart in this.endnotes)
                {
                    NoteLayoutInfo info = new NoteLayoutInfo(this.sectionLayoutBox);

                    RectangleF boundingRectangle = new RectangleF();
                    boundingRectangle.Width = width;
                    boundingRectangle.Height = noteRangeStart.Note.Body.DesiredSize.Height;
                    boundingRectangle.X = bodyMargin.Left;
                    boundingRectangle.Y = currentY;
                    currentY += boundingRectangle.Height;
                    info.BoundingRectangle = boundingRectangle;

                    this.endnoteLayoutInfos[noteRangeStart] = info;
                }

                this.endnoteLayoutInfosValid = true;
            }
        }

        public NoteLayoutInfo GetEndnoteLayoutInfo(EndnoteRangeStart note)
        {
            this.EnsureEndnoteLayoutInfosValid();

            NoteLayoutInfo info = null;

            this.endnoteLayoutInfos.TryGetValue(note, out info);

            return info;
        }

        /// <summary>
        /// Unlike footnotes, endnote registration ignores FootnoteRegistrationSuspendedCount.
        /// </summary>
        public void RegisterEndnote(EndnoteRangeStart note)
        {
            if (!this.endnotes.Contains(note))
            {
                this.endnotes.Add(note);
                this.endnoteLayoutInfosValid = false;
            }
        }
    }
}
