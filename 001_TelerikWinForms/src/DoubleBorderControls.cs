/*
 * Draws a table border as two parallel strips of the border colour separated by a white gap, in
 * horizontal and vertical forms that mirror each other. CreateChildElements adds the two strips
 * once. UpdateUIOverride then sets the colours, the negative margin and the visibility from
 * AssociatedBorderGridItem, or collapses the element when there is none. UpdateSize then stretches
 * the strips along the border and splits the border's thickness into thirds, so the middle third
 * shows the white Background.
 */
using System; using System.Collections.Generic; using System.Linq; using System.Text; using System.Windows.Forms; using Drawing = System.Drawing; using Telerik.WinForms.Documents.Layout; using Telerik.WinForms.Documents.Model; using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders; namespace Telerik.WinControls.RichTextEditor.UI { 
/// <summary> 
/// Defines a horizontal double border UIElement. 
/// </summary> 
public class DoubleHorizontalBorder : HorizontalTableBorderUIElement { public Rectangle TopRectangle { get; private set; }
 public Rectangle BottomRectangle { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 this.TopRectangle = new Rectangle();
 this.BottomRectangle = new Rectangle();
 this.Children.Add(this.TopRectangle);
 this.Children.Add(this.BottomRectangle); }
 /// <summary>
 /// A positive thickness below 1 is raised to 1, so a thin border still gets a visible margin; zero
 /// or negative thickness leaves the scale at 0 and the margin at 0, apart from the +1 on top.
 /// </summary>
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { float scaledThickness = 0;
 if (this.AssociatedBorderGridItem.Border.Thickness > 0) { scaledThickness = System.Math.Max(1, this.AssociatedBorderGridItem.Border.Thickness); }
 // Each side is pulled out by half of the scaled thickness, which centres the widened double
 // border on the grid line; the top side alone is shifted by one extra unit.
 this.Margin = new Thickness(-(scaledThickness * DoubleBorderHelper.GetBorderThicknessCoefficient(scaledThickness)) / 2, // left 
(-(scaledThickness * DoubleBorderHelper.GetBorderThicknessCoefficient(scaledThickness)) / 2) + 1, // top 
(-(scaledThickness * DoubleBorderHelper.GetBorderThicknessCoefficient(scaledThickness)) / 2), // right 
(-(scaledThickness * DoubleBorderHelper.GetBorderThicknessCoefficient(scaledThickness)) / 2)); // bottom 


this.TopRectangle.Fill = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 // The white background is what shows through between the two coloured strips.
 this.Background = new Drawing.SolidBrush(Colors.White);
 this.BottomRectangle.Fill = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 public override void UpdateSize(float width, float height) { float borderHeight = height;
 // The double border is made thicker than the requested height through the coefficient, but never
 // thinner than DefaultBorderSize; a height of zero or less is passed through unchanged.
 if (height > 0) { borderHeight = System.Math.Max(height * DoubleBorderHelper.GetBorderThicknessCoefficient(height), DoubleBorderHelper.DefaultBorderSize); }
 this.TopRectangle.Height = this.BottomRectangle.Height = borderHeight / 3;
 this.TopRectangle.Width = this.BottomRectangle.Width = width;
 // Example: with borderHeight 9, each strip is 3 high and the bottom strip starts at y 6, so y 3
 // to 6 stays white.
 this.BottomRectangle.Location = new Drawing.Point(0, (int)System.Math.Round(borderHeight - this.BottomRectangle.Height));
 // The widened height is passed to the base instead of the original one, so the element's own size
 // matches the strips.
 base.UpdateSize(width, borderHeight); } } 
/// <summary> 
/// Defines a vertical double border UIElement. 
/// </summary> 
public class DoubleVerticalBorder : VerticalTableBorderUIElement { public Rectangle LeftRectangle { get; private set; }
 public Rectangle RightRectangle { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 this.LeftRectangle = new Rectangle();
 this.RightRectangle = new Rectangle();
 this.Children.Add(this.LeftRectangle);
 this.Children.Add(this.RightRectangle); }
 /// <summary>
 /// The same thickness rule as the horizontal border: a positive value below 1 becomes 1, and zero
 /// keeps the margin at 0.
 /// </summary>
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { float scaledThickness = 0;
 if (this.AssociatedBorderGridItem.Border.Thickness > 0) { scaledThickness = System.Math.Max(1, this.AssociatedBorderGridItem.Border.Thickness); }
 this.Margin = new Thickness(-(scaledThickness * DoubleBorderHelper.GetBorderThicknessCoefficient(scaledThickness)) / 2, // left 
(-(scaledThickness * DoubleBorderHelper.GetBorderThicknessCoefficient(scaledThickness)) / 2) + 1, // top 
(-(scaledThickness * DoubleBorderHelper.GetBorderThicknessCoefficient(scaledThickness)) / 2), // right 
(-(scaledThickness * DoubleBorderHelper.GetBorderThicknessCoefficient(scaledThickness)) / 2)); // bottom 


this.LeftRectangle.Fill = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 this.Background = new Drawing.SolidBrush(Colors.White);
 this.RightRectangle.Fill = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 /// <summary>
 /// Mirror of the horizontal UpdateSize, with width as the thickness axis and height as the length.
 /// </summary>
 public override void UpdateSize(float width, float height) { float borderWidth = width;
 if (width > 0) { borderWidth = System.Math.Max(width * DoubleBorderHelper.GetBorderThicknessCoefficient(width), DoubleBorderHelper.DefaultBorderSize); }
 this.LeftRectangle.Width = this.RightRectangle.Width = borderWidth / 3;
 this.LeftRectangle.Height = this.RightRectangle.Height = height;
 // Example: with borderWidth 9, each strip is 3 wide and the right strip starts at x 6, so x 3 to
 // 6 shows the white background.
 this.RightRectangle.Location = new Drawing.Point((int)System.Math.Round(borderWidth - this.RightRectangle.Width), 0);
 base.UpdateSize(borderWidth, height); } } 
} 
