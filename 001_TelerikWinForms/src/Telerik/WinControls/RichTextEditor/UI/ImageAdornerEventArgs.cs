using System;
using System.Windows.Forms;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.FloatingBlocks;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>An image was resized with the adorner: the image and the size the frame had at the end of the drag.</summary>
    public class ImageResizedEventArgs : EventArgs
    {
        public ImageResizedEventArgs(ImageInline targetImageInline, Size newSize)
        {
            this.TargetImageInline = targetImageInline;
            this.NewSize = newSize;
        }

        public ImageInline TargetImageInline { get; private set; }

        public Size NewSize { get; private set; }
    }

    /// <summary>An image was rotated with the adorner: the image and its new angle in degrees.</summary>
    public class ImageRotatedEventArgs : EventArgs
    {
        public ImageRotatedEventArgs(ImageInline targetImageInline, double newAngle)
        {
            this.TargetImageInline = targetImageInline;
            this.NewAngle = newAngle;
        }

        public ImageInline TargetImageInline { get; private set; }

        public double NewAngle { get; private set; }
    }

    /// <summary>
    /// A floating block was dragged: the block, how far it moved (view pixels), where in the
    /// block it was grabbed, and the mouse event that ended the drag.
    /// </summary>
    public class BlockMovedEventArgs : EventArgs
    {
        public BlockMovedEventArgs(FloatingBlock targetFloatingBlock, Point offset, Point positionInBlock, MouseEventArgs mouseEventArgs)
        {
            this.TargetFloatingBlock = targetFloatingBlock;
            this.Offset = offset;
            this.PositionInBlock = positionInBlock;
            this.MouseEventArgs = mouseEventArgs;
        }

        public FloatingBlock TargetFloatingBlock { get; private set; }

        public Point Offset { get; private set; }

        public Point PositionInBlock { get; private set; }

        public MouseEventArgs MouseEventArgs { get; private set; }
    }

    /// <summary>
    /// Where a dragged floating block goes: its anchor moves to the document position under the
    /// block's new top-left corner, and its offsets change by the distance moved (in document
    /// units). Positions given as an alignment become offsets from the page; offsets from the
    /// paragraph are measured from the new anchor paragraph.
    /// </summary>
    internal static class FloatingBlockMovedCalculator
    {
        public static void CalculateFloatingBlockMovedPosition(IDocumentEditorPresenterContainer owner, BlockMovedEventArgs e,
            out FloatingBlockHorizontalPosition newHorizontalPosition, out FloatingBlockVerticalPosition newVerticalPosition, out DocumentPosition newDocumentPosition)
        {
            FloatingBlock block = e.TargetFloatingBlock;
            double scaleX = 1;
            double scaleY = 1;
            Telerik.WinForms.RichTextEditor.RadRichTextBox editor = owner as Telerik.WinForms.RichTextEditor.RadRichTextBox;
            if (editor != null)
            {
                scaleX = editor.ScaleFactor.Width == 0 ? 1 : editor.ScaleFactor.Width;
                scaleY = editor.ScaleFactor.Height == 0 ? 1 : editor.ScaleFactor.Height;
            }

            double dx = e.Offset.X / scaleX;
            double dy = e.Offset.Y / scaleY;

            Point mouse = e.MouseEventArgs != null ? new Point(e.MouseEventArgs.X, e.MouseEventArgs.Y) : new Point(0, 0);
            Point topLeft = new Point(mouse.X - e.PositionInBlock.X * scaleX, mouse.Y - e.PositionInBlock.Y * scaleY);
            System.Drawing.RectangleF blockRect = block.FirstLayoutBox != null ? block.FirstLayoutBox.ControlBoundingRectangle : System.Drawing.RectangleF.Empty;
            System.Drawing.RectangleF pageRect = System.Drawing.RectangleF.Empty;
            DocumentPosition blockPosition = new DocumentPosition(owner.Document);
            blockPosition.MoveToInline(block);
            SectionLayoutBox sectionBox = blockPosition.GetCurrentSectionBox();
            if (sectionBox != null)
            {
                pageRect = sectionBox.ControlBoundingRectangle;
            }

            newDocumentPosition = editor != null && editor.ActiveEditorPresenter != null
                ? editor.ActiveEditorPresenter.GetDocumentPositionFromViewPoint(topLeft)
                : new DocumentPosition(blockPosition);
            ParagraphLayoutBox newParagraph = newDocumentPosition != null ? newDocumentPosition.GetCurrentParagraphBox() : null;
            double newX = blockRect.X + dx;
            double newY = blockRect.Y + dy;

            FloatingBlockHorizontalPosition horizontal = block.HorizontalPosition;
            if (horizontal.ValueType == PositionValueType.Alignment)
            {
                newHorizontalPosition = new FloatingBlockHorizontalPosition(HorizontalRelativeFrom.Page, newX - pageRect.X);
            }
            else if (horizontal.RelativeFrom == HorizontalRelativeFrom.Paragraph && newParagraph != null)
            {
                newHorizontalPosition = new FloatingBlockHorizontalPosition(HorizontalRelativeFrom.Paragraph, newX - newParagraph.ControlBoundingRectangle.X);
            }
            else
            {
                newHorizontalPosition = new FloatingBlockHorizontalPosition(horizontal.RelativeFrom, horizontal.Offset + dx);
            }

            FloatingBlockVerticalPosition vertical = block.VerticalPosition;
            if (vertical.ValueType == PositionValueType.Alignment)
            {
                newVerticalPosition = new FloatingBlockVerticalPosition(VerticalRelativeFrom.Page, newY - pageRect.Y);
            }
            else if (vertical.RelativeFrom == VerticalRelativeFrom.Paragraph && newParagraph != null)
            {
                newVerticalPosition = new FloatingBlockVerticalPosition(VerticalRelativeFrom.Paragraph, newY - newParagraph.ControlBoundingRectangle.Y);
            }
            else
            {
                newVerticalPosition = new FloatingBlockVerticalPosition(vertical.RelativeFrom, vertical.Offset + dy);
            }
        }
    }
}
