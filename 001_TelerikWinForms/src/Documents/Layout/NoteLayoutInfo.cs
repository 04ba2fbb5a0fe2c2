/*
 * Pairs a note's computed bounding rectangle with the section layout box that computed it.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    class NoteLayoutInfo
    {
        public RectangleF BoundingRectangle { get; set; }

        public SectionLayoutBox ContainingSectionBox { get; set; }

        public NoteLayoutInfo(SectionLayoutBox containingSectionBox)
        {
            this.ContainingSectionBox = containingSectionBox;
        }
    }
}
