/*
 * Draws a three-dimensional table border from strips in lighter and darker shades of the border
 * colour, with the plain colour shown between them as the background. ThreeDColorHelper.GetBrush
 * gets one shade for the first edge with !IsEngraved and the other for the second edge with
 * IsEngraved, so setting IsEngraved swaps which side looks raised. The horizontal and vertical
 * classes each cut their thickness into quarters, with an outer strip on each side. The cross
 * class fills the junction where borders meet with a 4-by-4 grid of edge strips and corner cells.
 * It shows only the arms that the crossing's direction flags ask for.
 */
using System; using System.Collections.Generic; using System.Linq; using System.Text; using System.Windows.Forms; using Drawing = System.Drawing; using Telerik.WinForms.Documents.Layout; using Telerik.WinForms.Documents.Model; using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders; namespace Telerik.WinControls.RichTextEditor.UI { 
/// <summary> 
/// Defines a horizontal three-dimensional border UIElement. 
/// </summary> 
public class ThreeDHorizontalBorder : HorizontalTableBorderUIElement { public bool IsEngraved { get; set; }
 public Rectangle TopRectangle { get; private set; }
 public Rectangle BottomRectangle { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 this.TopRectangle = new Rectangle();
 this.BottomRectangle = new Rectangle();
 this.Children.Add(this.TopRectangle);
 this.Children.Add(this.BottomRectangle); }
 /// <summary>
 /// The element is pulled up by half the thickness and extended down by the same amount, centring
 /// it vertically on the grid line; the horizontal margins stay at zero.
 /// </summary>
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { this.Margin = new Thickness(0, // left 
-this.AssociatedBorderGridItem.Border.Thickness / 2.0, // top 
0, // right 
this.AssociatedBorderGridItem.Border.Thickness / 2.0); // bottom 


this.TopRectangle.Fill = this.GetFirstBrush();
 // The plain border colour shows in the middle half, between the two shaded strips.
 this.Background = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 this.BottomRectangle.Fill = this.GetSecondBrush();
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 private Drawing.SolidBrush GetFirstBrush() { return ThreeDColorHelper.GetBrush(this.AssociatedBorderGridItem.Border.Color, !this.IsEngraved); }
 private Drawing.SolidBrush GetSecondBrush() { return ThreeDColorHelper.GetBrush(this.AssociatedBorderGridItem.Border.Color, this.IsEngraved); }
 public override void UpdateSize(float width, float height) { float borderHeight = height;
 // Each strip takes a quarter of the height. Example: a height of 8 gives strips 2 high, the
 // bottom one at y 6, and leaves y 2 to 6 in the background colour.
 this.TopRectangle.Height = this.BottomRectangle.Height = borderHeight / 4;
 this.TopRectangle.Width = this.BottomRectangle.Width = width;
 // The offset is rounded to a whole pixel because Drawing.Point takes integers, so odd sizes can
 // shift the bottom strip by up to half a unit.
 this.BottomRectangle.Location = new Drawing.Point(0, (int)System.Math.Round(borderHeight - this.BottomRectangle.Height));
 base.UpdateSize(width, borderHeight); } } 
/// <summary> 
/// Defines a vertical three-dimensional border UIElement. 
/// </summary> 
public class ThreeDVerticalBorder : VerticalTableBorderUIElement { public bool IsEngraved { get; set; }
 public Rectangle LeftRectangle { get; private set; }
 public Rectangle RightRectangle { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 this.LeftRectangle = new Rectangle();
 this.RightRectangle = new Rectangle();
 this.Children.Add(this.LeftRectangle);
 this.Children.Add(this.RightRectangle); }
 /// <summary>
 /// The vertical border uses only the left and right margins, each half the thickness, to centre it
 /// horizontally on its grid line.
 /// </summary>
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { this.Margin = new Thickness(-this.AssociatedBorderGridItem.Border.Thickness / 2, // left 
0, // top 
this.AssociatedBorderGridItem.Border.Thickness / 2, // right 
0); // bottom 


this.LeftRectangle.Fill = this.GetFirstBrush();
 this.Background = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 this.RightRectangle.Fill = this.GetSecondBrush();
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 private Drawing.SolidBrush GetFirstBrush() { return ThreeDColorHelper.GetBrush(this.AssociatedBorderGridItem.Border.Color, !this.IsEngraved); }
 private Drawing.SolidBrush GetSecondBrush() { return ThreeDColorHelper.GetBrush(this.AssociatedBorderGridItem.Border.Color, this.IsEngraved); }
 public override void UpdateSize(float width, float height) { float borderWidth = width;
 // Mirror of the horizontal layout: each strip is a quarter of the width, and the right strip sits
 // at width minus that quarter.
 this.LeftRectangle.Width = this.RightRectangle.Width = borderWidth / 4;
 this.LeftRectangle.Height = this.RightRectangle.Height = height;
 this.RightRectangle.Location = new Drawing.Point((int)System.Math.Round(borderWidth - this.RightRectangle.Width), 0);
 base.UpdateSize(borderWidth, height); } } 
/// <summary> 
/// Defines a three-dimensional cross border UIElement. 
/// </summary> 
public class ThreeDCrossBorder : CrossTableBorderUIElement { public bool IsEngraved { get; set; }
 /// <summary>
 /// The eight rectangles form a 4-by-4 grid: TLRect, TRRect, BLRect and BRRect are
 /// quarter-by-quarter corner cells, and LeftRect, TopRect, RightRect and BottomRect are
 /// full-length edge strips.
 /// </summary>
 public Rectangle TLRect { get; private set; }
 public Rectangle TRRect { get; private set; }
 public Rectangle BLRect { get; private set; }
 public Rectangle BRRect { get; private set; }
 public Rectangle LeftRect { get; private set; }
 public Rectangle TopRect { get; private set; }
 public Rectangle RightRect { get; private set; }
 public Rectangle BottomRect { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 // AutoSize is turned off so the sizes that ArrangeRectangles sets explicitly are kept.
 this.TLRect = new Rectangle() { AutoSize = false };
 this.TRRect = new Rectangle() { AutoSize = false };
 this.BLRect = new Rectangle() { AutoSize = false };
 this.BRRect = new Rectangle() { AutoSize = false };
 this.LeftRect = new Rectangle() { AutoSize = false };
 this.TopRect = new Rectangle() { AutoSize = false };
 this.RightRect = new Rectangle() { AutoSize = false };
 this.BottomRect = new Rectangle() { AutoSize = false };
 this.Children.Add(this.TLRect);
 this.Children.Add(this.TRRect);
 this.Children.Add(this.BLRect);
 this.Children.Add(this.BRRect);
 this.Children.Add(this.LeftRect);
 this.Children.Add(this.TopRect);
 this.Children.Add(this.RightRect);
 this.Children.Add(this.BottomRect); }
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { var border = this.AssociatedCrossBorderGridItem;
 // The margin centres the element on the crossing point, using half the horizontal and vertical
 // sizes of the crossing item.
 this.Margin = new Thickness(-border.HorizontalSize / 2, // left 
-border.VerticalSize / 2, // top 
border.HorizontalSize / 2, // right 
border.VerticalSize / 2); // bottom 


// The element's own size comes from the crossing item's sizes, not only from layout.
this.Width = border.HorizontalSize;
 this.Height = border.VerticalSize;
 var firstBrush = this.GetFirstBrush();
 var secondBrush = this.GetSecondBrush();
 this.Background = new Drawing.SolidBrush(border.Border.Color);
 // TLRect, TRRect, BLRect, LeftRect and TopRect share the first shade, while BRRect, RightRect and
 // BottomRect use the second, so the bottom-right sides look opposite to the top-left ones.
 this.TLRect.Fill = firstBrush;
 this.TRRect.Fill = firstBrush;
 this.BLRect.Fill = firstBrush;
 this.BRRect.Fill = secondBrush;
 this.LeftRect.Fill = firstBrush;
 this.TopRect.Fill = firstBrush;
 this.RightRect.Fill = secondBrush;
 this.BottomRect.Fill = secondBrush;
 bool hasLeftCrossDirection = border.CrossBorderDirection.HasFlag(CrossBorderDirection.Left);
 // A top arm is suppressed on the first row box and a bottom arm on the last row box, even when
 // the direction flags include them.
 bool hasTopCrossDirection = border.CrossBorderDirection.HasFlag(CrossBorderDirection.Top) && !this.IsOnFirstRowBox;
 bool hasRightCrossDirection = border.CrossBorderDirection.HasFlag(CrossBorderDirection.Right);
 bool hasBottomCrossDirection = border.CrossBorderDirection.HasFlag(CrossBorderDirection.Bottom) && !this.IsOnLastRowBox;
 // Arms that are not flagged are set to Hidden rather than Collapsed.
 this.LeftRect.Visibility = hasLeftCrossDirection ? ElementVisibility.Visible : ElementVisibility.Hidden;
 this.TopRect.Visibility = hasTopCrossDirection ? ElementVisibility.Visible : ElementVisibility.Hidden;
 this.RightRect.Visibility = hasRightCrossDirection ? ElementVisibility.Visible : ElementVisibility.Hidden;
 this.BottomRect.Visibility = hasBottomCrossDirection ? ElementVisibility.Visible : ElementVisibility.Hidden;
 // Each corner cell is visible only when both edges that meet at it are visible. Example: flags
 // Left and Top on a middle row show LeftRect, TopRect and TLRect only.
 this.TLRect.Visibility = (hasTopCrossDirection && hasLeftCrossDirection) ? ElementVisibility.Visible : ElementVisibility.Hidden;
 this.TRRect.Visibility = (hasTopCrossDirection && hasRightCrossDirection) ? ElementVisibility.Visible : ElementVisibility.Hidden;
 this.BLRect.Visibility = (hasBottomCrossDirection && hasLeftCrossDirection) ? ElementVisibility.Visible : ElementVisibility.Hidden;
 this.BRRect.Visibility = (hasBottomCrossDirection && hasRightCrossDirection) ? ElementVisibility.Visible : ElementVisibility.Hidden;
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 private Drawing.SolidBrush GetFirstBrush() { return ThreeDColorHelper.GetBrush(this.AssociatedBorderGridItem.Border.Color, !this.IsEngraved); }
 private Drawing.SolidBrush GetSecondBrush() { return ThreeDColorHelper.GetBrush(this.AssociatedBorderGridItem.Border.Color, this.IsEngraved); }
 /// <summary>
 /// The rectangles are arranged before base.UpdateSize runs, using the width and height passed in.
 /// </summary>
 public override void UpdateSize(float width, float height) { this.ArrangeRectangles(width, height);
 base.UpdateSize(width, height); }
 /// <summary>
 /// Example: width 8 and height 12 give quarters of 2 and 3. TopRect and BottomRect become 8x3,
 /// LeftRect and RightRect 2x12, and every corner cell 2x3.
 /// </summary>
 private void ArrangeRectangles(float width, float height) { float horizontalBorderSize = width / 4;
 float verticalBorderSize = height / 4;
 this.BottomRect.Size = this.TopRect.Size = new Drawing.Size((int)Math.Round(width), (int)Math.Round(verticalBorderSize));
 this.LeftRect.Size = this.RightRect.Size = new Drawing.Size((int)Math.Round(horizontalBorderSize), (int)Math.Round(height));
 this.TLRect.Size = this.TRRect.Size = this.BLRect.Size = this.BRRect.Size = new Drawing.Size((int)Math.Round(horizontalBorderSize), (int)Math.Round(verticalBorderSize));
 // BLRect and BottomRect start three quarters down; in the example above that is y 9. TLRect,
 // LeftRect and TopRect are not moved here.
 this.BLRect.Location = this.BottomRect.Location = new Drawing.Point(0, (int)Math.Round(3 * verticalBorderSize));
 this.TRRect.Location = this.RightRect.Location = new Drawing.Point((int)Math.Round(3 * horizontalBorderSize), 0);
 // BRRect takes both offsets; in the example above it sits at (6, 9) in the bottom-right cell.
 this.BRRect.Location = new Drawing.Point((int)Math.Round(3 * horizontalBorderSize), (int)Math.Round(3 * verticalBorderSize)); } } 
} 
