/*
 * Draws a short horizontal black rule above the footnote and endnote areas. In paged mode, the
 * current section box is checked for a first footnote, and when that footnote has layout info a
 * separator is drawn at its position. In any other mode footnotes are skipped and the last
 * section's last layout box is used. Endnotes are then checked the same way for whichever section
 * box was chosen.
 */
using System;
using System.Drawing;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Notes;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Rectangle = Telerik.WinControls.RichTextEditor.UI.Rectangle;

namespace Telerik.WinForms.Documents.UI.Layers.SectionDecorationLayers
{
    public class NotesSeparatorLayer : PooledDecorationUILayerBase
    {
        #region Fields & Constants

        /// <summary>
        /// The rule is at most 200 units wide and never wider than the page's text width: an
        /// 816-wide page with left and right margins of 96 gives 200, and a 300-wide one gives 108.
        /// </summary>
        private static readonly int MAX_SEPARATOR_WIDTH = 200;
        private static readonly int SEPARATOR_OFFSET = 6;

        /// <summary>
        /// One brush is shared by every separator this layer draws.
        /// </summary>
        private readonly Brush fillBrush;

        #endregion

        #region Properties

        public override string Name
        {
            get
            {
                return DefaultUILayers.NotesSeparatorLayer;
            }
        }


        #endregion

        #region Constructors

        public NotesSeparatorLayer(ObjectPool pool)
            : base(pool)
        {
            this.fillBrush = new SolidBrush(Colors.Black);
        }

        #endregion

        #region Methods

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            RadDocument document = context.Presenter.Owner.Document;
            SectionLayoutBox sectionBox;
            FootnoteRangeStart firstFootnote;
            NoteLayoutInfo info;
            if (document.LayoutMode == DocumentLayoutMode.Paged)
            {
                sectionBox = context.CurrentSectionBox;
                firstFootnote = sectionBox.GetFootnotes().FirstOrDefault();
                if (firstFootnote != null)
                {
                    info = sectionBox.GetFootnoteLayoutInfo(firstFootnote);
                    if (info != null)
                    {
                        this.DrawSeparatorLine(info, sectionBox);
                    }
                }
            }
            else
            {
                sectionBox = (SectionLayoutBox)document.Sections.Last.LastLayoutBox;
            }

            EndnoteRangeStart firstEndnote = sectionBox.GetEndnotes().FirstOrDefault();
            if (firstEndnote != null)
            {
                NoteLayoutInfo endnoteInfo = sectionBox.GetEndnoteLayoutInfo(firstEndnote);
                if (endnoteInfo != null)
                {
                    this.DrawSeparatorLine(endnoteInfo, sectionBox);
                }
            }
        }

        private void DrawSeparatorLine(NoteLayoutInfo info, SectionLayoutBox sectionBox)
        {
            Rectangle line = new Rectangle();
            line.Fill = this.fillBrush;

            Section section = sectionBox.AssociatedSection;

            line.Height = 1;
            line.Width = Math.Min(MAX_SEPARATOR_WIDTH, section.ActualPageSize.Width - section.ActualPageMargin.Horizontal);
            Canvas.SetLeft(line, info.BoundingRectangle.Left);
            // The note's rectangle top is added to the section box's top, and the rule is lifted 6
            // units above the note area.
            Canvas.SetTop(line, sectionBox.BoundingRectangle.Top + info.BoundingRectangle.Top - SEPARATOR_OFFSET);
            this.AddPooledDecorationElement(line);
        }

        /// <summary>
        /// Nothing is reset; DrawSeparatorLine sets fill, size and position on each rectangle it
        /// creates.
        /// </summary>
        protected override void ResetPooledElementProperties(object element)
        {
        }
        #endregion
    }
}
