/*
 * Shows an anchor image to the left of the layout box that contains the selected floating block.
 * It appears only when formatting symbols are on and the selection is a single floating block
 * inside the viewport.
 */
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.UI.Layers.TextDecorationLayers
{
    public class AnchorFloatingBlockDecorationUILayer : DecorationUILayerBase
    {
        Image anchorImage;
        public override string Name
        {
            get
            {
                return DefaultUILayers.FloatingBlockAnchorDecoration;
            }
        }

        /// <summary>
        /// Returns true so the layer is updated even without invalidation, because the anchor
        /// follows the selection and not only the layout.
        /// </summary>
        public override bool ShouldUpdateWhenNotInvalidated
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// The image is loaded once here; each update repositions this same element and adds it
        /// again.
        /// </summary>
        public AnchorFloatingBlockDecorationUILayer()
        {
            this.anchorImage = new Image();
            this.anchorImage.Source = new BitmapImage(TelerikUtils.GetResourceUri("Images/anchor.png"));
        }

        public override void UpdateUIViewPortOverride(UILayerUpdateContext context)
        {
            FloatingBlock selectedFloatingBlock = this.Document.Selection.GetSelectedSingleInline() as FloatingBlock;
            // No anchor is shown when symbols are hidden, when the selection is not a single
            // floating block, or when the block has no layout yet.
            if (!this.Document.ShowFormattingSymbols || selectedFloatingBlock == null || selectedFloatingBlock.FirstLayoutBox == null)
            {
                return;
            }

            var viewPort = context.ViewPort;
            // Skips blocks whose first layout box lies outside the viewport.
            if (!viewPort.IntersectsWith(selectedFloatingBlock.FirstLayoutBox.ControlBoundingRectangle))
            {
                return;
            }

            this.AddAnchor(selectedFloatingBlock);
        }

        private void AddAnchor(FloatingBlock selectedBlock)
        {
            var parent = selectedBlock.FirstLayoutBox.Parent;

            // The anchor sits 16 units left of the containing box's left edge and is aligned with
            // its top.
            Canvas.SetLeft(this.anchorImage, parent.ControlBoundingRectangle.Left - 16);
            Canvas.SetTop(this.anchorImage, parent.ControlBoundingRectangle.Top);

            this.AddDecorationElement(this.anchorImage);
        }
    }
}
