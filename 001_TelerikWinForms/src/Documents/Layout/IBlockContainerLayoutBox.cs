using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    /// <summary>
    /// A layout box that holds blocks (a section, a table cell): its paragraphs ask it for the floating blocks
    /// they flow around and whether it can grow while being laid out.
    /// </summary>
    public interface IBlockContainerLayoutBox
    {
        IEnumerable<FloatingBlockLayoutBox> GetFloatingBlocks();

        RectangleF GetFloatingBoxLayoutRect(FloatingBlockLayoutBox floatingBox, ParagraphLayoutBox paragraphBox);

        SizeF CallMeasureOverrideInternal(SizeF availableSize);

        IEnumerable<FloatingBlockLayoutBox> GetFloatingBlocksAffectingLayout(LayoutBox containerBox);

        bool IsFragmentationSuspended();

        bool? CanGrowVertically(float desiredHeight);
    }
}
