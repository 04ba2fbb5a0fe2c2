/*
 * Draws a single-line table-border crossing as one stretched rectangle in the border colour. It is
 * sized to the grid item's horizontal and vertical sizes and centred on the crossing point through
 * its margin, or collapsed when no grid item is associated.
 */
using System.Drawing;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;
using TelerikRectangle = Telerik.WinControls.RichTextEditor.UI.Rectangle;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class SingleCrossBorder : CrossTableBorderUIElement
    {
        #region Properties

        public TelerikRectangle BorderRectangle { get; private set; }

        #endregion

        #region Methods

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            // AutoSize and stretching in both directions make the rectangle fill whatever size
            // this element is given.
            BorderRectangle = new TelerikRectangle();
            BorderRectangle.AutoSize = true;
            BorderRectangle.StretchVertically = BorderRectangle.StretchHorizontally = true;
            Children.Add(BorderRectangle);
        }

        protected override void UpdateUIOverride()
        {
            if (AssociatedBorderGridItem != null)
            {
                // Left and top are pulled back by half the size, and right and bottom are pushed
                // out by the same amount. With HorizontalSize 4, the left margin is -2, the right
                // margin is 2 and the width is 4, so the cross is centred on the point.
                this.Margin = (System.Windows.Forms.Padding)new Thickness(-AssociatedCrossBorderGridItem.HorizontalSize / 2,
                    -AssociatedCrossBorderGridItem.VerticalSize / 2,
                    AssociatedCrossBorderGridItem.HorizontalSize / 2,
                    AssociatedCrossBorderGridItem.VerticalSize / 2);
                this.Width = AssociatedCrossBorderGridItem.HorizontalSize;
                this.Height = AssociatedCrossBorderGridItem.VerticalSize;
                this.BorderRectangle.Fill = new SolidBrush(this.AssociatedBorderGridItem.Border.Color);
                this.Visibility = Telerik.WinControls.ElementVisibility.Visible;
            } 
            else 
            {
                this.Visibility = Telerik.WinControls.ElementVisibility.Collapsed;
            }
        }

        #endregion
    }
}
