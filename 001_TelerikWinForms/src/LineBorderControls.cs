/*
 * Draws a table border as a single stroked line whose dash pattern comes from DashArray, in
 * horizontal and vertical forms. UpdateUIOverride reads the thickness and colour from
 * AssociatedBorderGridItem, centres the line on the grid line through a negative margin, and hides
 * the element when there is no item. UpdateSize then sets the line's length from the size that
 * layout passes in.
 */
using System; using System.Collections.Generic; using System.Linq; using System.Text; using System.Windows.Forms; using Drawing = System.Drawing; using Telerik.WinForms.Documents.Layout; using Telerik.WinForms.Documents.Model; using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders; namespace Telerik.WinControls.RichTextEditor.UI { 
/// <summary> 
/// Defines a horizontal line border UIElement. 
/// </summary> 
public class LineHorizontalBorder : HorizontalTableBorderUIElement { public DoubleCollection DashArray { get; set; }
 public Line BorderLine { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 // X2 of 100 is only a starting value; UpdateSize replaces it with the real length.
 this.BorderLine = new Line() { X1 = 0, X2 = 100, Y1 = 0, Y2 = 0 };
 this.Children.Add(this.BorderLine); }
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { double thickness = this.AssociatedBorderGridItem.Border.Thickness / 2;
 // Half the thickness is taken off the left and top sides, which places the stroke centre on the
 // grid line. Example: thickness 2 gives a margin of (-1, -1, 1, 1).
 this.Margin = new Thickness(-thickness, -thickness, thickness, thickness);
 // The line runs at y equal to half the thickness, so the whole stroke width fits inside the
 // element.
 this.BorderLine.Y1 = this.BorderLine.Y2 = thickness;
 this.BorderLine.StrokeThickness = this.AssociatedBorderGridItem.Border.Thickness;
 this.BorderLine.Stroke = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 this.BorderLine.StrokeDashArray = this.DashArray;
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 public override void UpdateSize(float width, float height) { base.UpdateSize(width, height);
 // The height never falls below 0.5, so a zero-height border keeps a minimum height.
 this.Height = System.Math.Max(height, 0.5);
 // The line extends past the width by the element's height. Example: width 100 and height 2 give
 // X2 102.
 this.BorderLine.X2 = width + this.Height; } } 
/// <summary> 
/// Defines a vertical line border UIElement. 
/// </summary> 
public class LineVerticalBorder : VerticalTableBorderUIElement { public DoubleCollection DashArray { get; set; }
 public Line BorderLine { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 this.BorderLine = new Line() { X1 = 0, X2 = 0, Y1 = 0, Y2 = 1 };
 this.Children.Add(this.BorderLine); }
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { double thickness = this.AssociatedBorderGridItem.Border.Thickness / 2;
 // Only the horizontal sides get a margin, centring the vertical stroke on its grid line.
 this.Margin = new Thickness(-thickness, 0, thickness, 0);
 this.BorderLine.X1 = this.BorderLine.X2 = thickness;
 this.BorderLine.Stroke = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 this.BorderLine.StrokeThickness = this.AssociatedBorderGridItem.Border.Thickness;
 this.BorderLine.StrokeDashArray = this.DashArray;
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 public override void UpdateSize(float width, float height) { base.UpdateSize(width, height);
 this.Width = System.Math.Max(width, 0.5);
 // The vertical line runs the full height that layout passes in, without the extra length the
 // horizontal border adds.
 this.BorderLine.Y2 = height; } } 
} 
