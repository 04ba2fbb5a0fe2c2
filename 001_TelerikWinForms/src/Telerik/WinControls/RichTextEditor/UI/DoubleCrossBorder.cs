/*
 * Draws a table-border crossing as a double line, built from a 3x3 grid of filled rectangles: four
 * side bars, four corner squares and an open centre. CreateChildElements builds the eight pieces
 * once. UpdateUIOverride colours them and shows or hides each one from the grid item's
 * CrossBorderDirection flags. UpdateSize scales the requested size and lays the pieces out through
 * ArrangeRectangles. When a direction flag is set, its side bar is collapsed so that the double
 * line runs through that edge. A corner square is drawn only where two such open directions meet.
 */
using System;
using System.Drawing;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;
using TelerikRectangle = Telerik.WinControls.RichTextEditor.UI.Rectangle;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class DoubleCrossBorder : CrossTableBorderUIElement
    {
        #region Properties

        public TelerikRectangle TLRect { get; private set; }
        public TelerikRectangle TRRect { get; private set; }
        public TelerikRectangle BLRect { get; private set; }
        public TelerikRectangle BRRect { get; private set; }
        public TelerikRectangle LeftRect { get; private set; }
        public TelerikRectangle TopRect { get; private set; }
        public TelerikRectangle RightRect { get; private set; }
        public TelerikRectangle BottomRect { get; private set; }

        #endregion

        #region Methods

        /// <summary>
        /// Each rectangle is created with AutoSize off so that the explicit Size and Location set
        /// in ArrangeRectangles decide its geometry. The corner pieces are added first and the side
        /// bars after them.
        /// </summary>
        protected override void CreateChildElements()
        {
            base.CreateChildElements();

            this.TLRect = new TelerikRectangle();
            this.TLRect.AutoSize = false;

            this.TRRect = new TelerikRectangle();
            this.TRRect.AutoSize = false;

            this.BLRect = new TelerikRectangle();
            this.BLRect.AutoSize = false;

            this.BRRect = new TelerikRectangle();
            this.BRRect.AutoSize = false;

            this.LeftRect = new TelerikRectangle();
            this.LeftRect.AutoSize = false;

            this.TopRect = new TelerikRectangle();
            this.TopRect.AutoSize = false;

            this.RightRect = new TelerikRectangle();
            this.RightRect.AutoSize = false;

            this.BottomRect = new TelerikRectangle();
            this.BottomRect.AutoSize = false;

            Children.Add(this.TLRect);
            Children.Add(this.TRRect);
            Children.Add(this.BLRect);
            Children.Add(this.BRRect);

            Children.Add(this.LeftRect);
            Children.Add(this.TopRect);
            Children.Add(this.RightRect);
            Children.Add(this.BottomRect);
        }

        protected override void UpdateUIOverride()
        {
            // Without an associated grid item the element is collapsed and nothing is computed.
            if (AssociatedBorderGridItem != null)
            {
                CrossBorderGridItem gridItem = AssociatedCrossBorderGridItem;
                // A positive thickness is raised to at least 1, so 0.5 becomes 1. Zero or a
                // negative value stays 0, and then the margin below is 0 as well.
                float thickness = 0;
                if (this.AssociatedBorderGridItem.Border.Thickness > 0)
                {
                    thickness = Math.Max(1, this.AssociatedBorderGridItem.Border.Thickness);
                }

                // The negative margin is half the scaled double-border width plus half the plain
                // thickness, on every side. This centres the enlarged cross on the grid point.
                this.Margin = (System.Windows.Forms.Padding)new Thickness(-(thickness * DoubleBorderHelper.GetBorderThicknessCoefficient(thickness) / 2)- thickness/2);
                SolidBrush brush = new SolidBrush(gridItem.Border.Color);
                // The white background shows through the empty centre cell and through any
                // collapsed side bar, and gives the gap between the two lines.
                SolidBrush backgroundBrush = new SolidBrush(Colors.White);
                Background = backgroundBrush;

                // All eight pieces share one brush in the border colour.
                TLRect.Fill = brush;
                TRRect.Fill = brush;
                BLRect.Fill = brush;
                BRRect.Fill = brush;
                LeftRect.Fill = brush;
                TopRect.Fill = brush;
                RightRect.Fill = brush;
                BottomRect.Fill = brush;

                bool isLeftBorderVisible = gridItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Left);
                // Top is treated as not continuing on the first row box, and bottom as not
                // continuing on the last row box. The outer edge of the table is therefore closed.
                bool isTopBorderVisible = gridItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Top) && !this.IsOnFirstRowBox;
                bool isRightBorderVisible = gridItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Right);
                bool isBottomBorderVisible = gridItem.CrossBorderDirection.HasFlag(CrossBorderDirection.Bottom) && !this.IsOnLastRowBox;

                this.LeftRect.Visibility = isLeftBorderVisible ? ElementVisibility.Collapsed : ElementVisibility.Visible;
                this.TopRect.Visibility = isTopBorderVisible ? ElementVisibility.Collapsed : ElementVisibility.Visible;
                this.RightRect.Visibility = isRightBorderVisible ? ElementVisibility.Collapsed : ElementVisibility.Visible;
                this.BottomRect.Visibility = isBottomBorderVisible ? ElementVisibility.Collapsed : ElementVisibility.Visible;


                this.TLRect.Visibility = (isTopBorderVisible && isLeftBorderVisible) ? ElementVisibility.Visible : ElementVisibility.Collapsed;
                this.TRRect.Visibility = (isTopBorderVisible && isRightBorderVisible) ? ElementVisibility.Visible : ElementVisibility.Collapsed;
                this.BLRect.Visibility = (isBottomBorderVisible && isLeftBorderVisible) ? ElementVisibility.Visible : ElementVisibility.Collapsed;
                this.BRRect.Visibility = (isBottomBorderVisible && isRightBorderVisible) ? ElementVisibility.Visible : ElementVisibility.Collapsed;

                this.Visibility = ElementVisibility.Visible;
            }
            else 
            {
                this.Visibility = ElementVisibility.Collapsed;
            }
        }
     
        /// <summary>
        /// Only positive dimensions are scaled, by the helper's coefficient for that value, and
        /// each is kept at no less than DefaultBorderSize. A width or height of zero or below is
        /// passed through unchanged.
        /// </summary>
        public override void UpdateSize(float width, float height)
        {
            float newHeight = height;
            if (height > 0)
            {
                newHeight = Math.Max(height * DoubleBorderHelper.GetBorderThicknessCoefficient(height), DoubleBorderHelper.DefaultBorderSize);
            }

            float newWidth = width;
            if (width > 0)
            {
                newWidth = Math.Max(width * DoubleBorderHelper.GetBorderThicknessCoefficient(width), DoubleBorderHelper.DefaultBorderSize);
            }

            // The pieces are arranged from the adjusted size before the base class receives that
            // same size.
            this.ArrangeRectangles(newWidth, newHeight);
            base.UpdateSize(newWidth, newHeight);
        }

        /// <summary>
        /// Splits the area into thirds and rounds every size and offset to whole pixels. For
        /// example, width 10 gives partWidth 3.33, so the right bar is 3 wide at x = round(6.67) =
        /// 7. It ends at 10, and the rounding leaves no gap.
        /// </summary>
        private void ArrangeRectangles(float width, float height)
        {
            float partWidth = width / 3;
            float partHeight = height / 3;

            // The left and right bars span the full height, and the top and bottom bars span the
            // full width. Each corner covers one cell.
            this.LeftRect.Size = new System.Drawing.Size((int)Math.Round(partWidth), (int)Math.Round(height));
            this.RightRect.Size = new System.Drawing.Size((int)Math.Round(partWidth), (int)Math.Round(height));

            this.TopRect.Size = new System.Drawing.Size((int)Math.Round(width), (int)Math.Round(partHeight));
            this.BottomRect.Size = new System.Drawing.Size((int)Math.Round(width), (int)Math.Round(partHeight));

            this.TLRect.Size = new System.Drawing.Size((int)Math.Round(partWidth), (int)Math.Round(partHeight));
            this.TRRect.Size = new System.Drawing.Size((int)Math.Round(partWidth), (int)Math.Round(partHeight));
            this.BLRect.Size = new System.Drawing.Size((int)Math.Round(partWidth), (int)Math.Round(partHeight));
            this.BRRect.Size = new System.Drawing.Size((int)Math.Round(partWidth), (int)Math.Round(partHeight));

            // Only the pieces on the right or bottom are positioned here. The left, top and
            // top-left pieces get no location in this method and keep their current one.
            this.BLRect.Location = new System.Drawing.Point(0, (int)Math.Round(2 * partHeight));
            this.BottomRect.Location = new System.Drawing.Point(0, (int)Math.Round(2 * partHeight));
            this.TRRect.Location = new System.Drawing.Point((int)Math.Round(2 * partWidth), 0);
            this.RightRect.Location = new System.Drawing.Point((int)Math.Round(2 * partWidth), 0);
            this.BRRect.Location = new System.Drawing.Point((int)Math.Round(2 * partWidth), (int)Math.Round(2 * partHeight));
        }

        #endregion
    }
}
