using System;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders
{
    /// <summary>
    /// Single line decoration provider
    /// </summary>
    public class LineDecoration : IUnderlineUIDecorationProvider
    {
        private DoubleCollection strokeDashArray;

        /// <summary>
        /// Gets the stroke dash array.
        /// <remarks>Line will be draw depending on the DoubleCollection</remarks>
        /// </summary>
        public DoubleCollection StrokeDashArray
        {
            // Returns a fresh copy each time, so each drawn line gets its own collection and the
            // shared pattern is never changed through a line.
            get
            {
                if (this.strokeDashArray == null)
                {
                    return null;
                }

                DoubleCollection copy = new DoubleCollection();
                foreach (double val in this.strokeDashArray)
                {
                    copy.Add(val);
                }

                return copy;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LineDecoration"/> class.
        /// </summary>
        public LineDecoration()
        {
            this.strokeDashArray = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LineDecoration"/> class.
        /// </summary>
        /// <param name="strokeDashArray">The stroke dash array.</param>
        public LineDecoration(DoubleCollection strokeDashArray)
        {
            // The pattern is frozen, so a null argument throws here. Use the parameterless
            // constructor for a solid line.
            this.strokeDashArray = strokeDashArray;
            this.strokeDashArray.Freeze();
        }

        /// <summary>
        /// Creates a single line.
        /// </summary>
        /// <param name="currentRectangle">The current rectangle.</param>
        /// <param name="color">The color.</param>
        /// <returns>Line element for the current rectangle with the defined color</returns>
        public UIElement CreateDecorationUI(RectangleF currentRectangle, Color color)
        {
            Line underline = new Line();
            underline.Stroke = new System.Drawing.SolidBrush((System.Drawing.Color)color);
            double yCoord;
            // Above half a unit, thickness is rounded to whole pixels. With h=1.4: thickness 1, y
            // = ceil(Top)+1.5, so the line sits below the rectangle's top edge.
            if (currentRectangle.Height > 0.5)
            {
                underline.StrokeThickness = Math.Round(currentRectangle.Height);
                yCoord = Math.Ceiling(currentRectangle.Top) + underline.StrokeThickness * 3.0 / 2.0f;
            }
            else
            {
                underline.StrokeThickness = currentRectangle.Height;
                yCoord = currentRectangle.Top + underline.StrokeThickness * 3.0 / 2.0f;
            }

            underline.X1 = currentRectangle.Left;
            underline.Y1 = yCoord;
            underline.X2 = currentRectangle.Right;
            underline.Y2 = yCoord;
            underline.IsHitTestVisible = false;
            underline.StrokeDashArray = this.StrokeDashArray;

            return underline;
        }

        /// <summary>
        /// Dashed instances report their pattern text, not the localized "single line" name.
        /// </summary>
        public override string ToString()
        {
            if (this.strokeDashArray != null)
            {
                return this.strokeDashArray.ToString();
            }

            return Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_LineDecoration_SingleLine");
        }
    }
}
