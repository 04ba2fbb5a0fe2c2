/*
 * Draws a solid table border as one filled rectangle in the border colour, in horizontal and
 * vertical forms. UpdateUIOverride sets the fill, the rectangle's thickness and a margin that
 * centres it on the grid line, or collapses the element when no AssociatedBorderGridItem is set.
 * UpdateSize then stretches the rectangle along the border.
 */
using System; using System.Collections.Generic; using System.Linq; using System.Text; using System.Windows.Forms; using Drawing = System.Drawing; using Telerik.WinForms.Documents.Layout; using Telerik.WinForms.Documents.Model; using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders; namespace Telerik.WinControls.RichTextEditor.UI { 
/// <summary> 
/// Defines a horizontal single border UIElement. 
/// </summary> 
public class SingleHorizontalBorder : HorizontalTableBorderUIElement { public Rectangle BorderRectangle { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 this.BorderRectangle = new Rectangle();
 this.Children.Add(this.BorderRectangle); }
 /// <summary>
 /// Each side of the margin works out to half the thickness; the top and bottom use (2 * t) / 4.0,
 /// which equals t / 2. Example: thickness 2 gives a margin of (-1, -1, 1, 1).
 /// </summary>
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { this.Margin = new Thickness(-this.AssociatedBorderGridItem.Border.Thickness / 2, // left 
(2 * -this.AssociatedBorderGridItem.Border.Thickness) / 4.0, // top 
this.AssociatedBorderGridItem.Border.Thickness / 2, // right 
(2 * this.AssociatedBorderGridItem.Border.Thickness) / 4.0); // bottom 


this.BorderRectangle.Fill = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 // The rectangle's height follows the border thickness, not the height passed to UpdateSize; only
 // its width comes from layout.
 this.BorderRectangle.Height = this.AssociatedBorderGridItem.Border.Thickness;
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 public override void UpdateSize(float width, float height) { base.UpdateSize(width, height);
 // Layout sets only the length here; the thickness stays as UpdateUIOverride left it.
 this.BorderRectangle.Width = width; } } 
/// <summary> 
/// Defines a vertical single border UIElement. 
/// </summary> 
public class SingleVerticalBorder : VerticalTableBorderUIElement { public Rectangle BorderRectangle { get; private set; }
 protected override void CreateChildElements() { base.CreateChildElements();
 this.BorderRectangle = new Rectangle();
 this.Children.Add(this.BorderRectangle); }
 protected override void UpdateUIOverride() { if (this.AssociatedBorderGridItem != null) { this.Margin = new Thickness(-this.AssociatedBorderGridItem.Border.Thickness / 2, // left 
(2 * -this.AssociatedBorderGridItem.Border.Thickness) / 4.0, // top 
this.AssociatedBorderGridItem.Border.Thickness / 2, // right 
(2 * this.AssociatedBorderGridItem.Border.Thickness) / 4.0); // bottom 


this.BorderRectangle.Fill = new Drawing.SolidBrush(this.AssociatedBorderGridItem.Border.Color);
 // For the vertical border, the thickness sets the width, and UpdateSize supplies the height.
 this.BorderRectangle.Width = this.AssociatedBorderGridItem.Border.Thickness;
 this.Visibility = ElementVisibility.Visible; } else { this.Visibility = ElementVisibility.Collapsed; } }
 public override void UpdateSize(float width, float height) { base.UpdateSize(width, height);
 // The rectangle spans the full height that layout passes in.
 this.BorderRectangle.Height = height; } } 
} 
