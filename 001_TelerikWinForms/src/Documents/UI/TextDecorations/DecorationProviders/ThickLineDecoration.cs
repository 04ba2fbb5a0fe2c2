using System;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders
{
    /// <summary>
    /// Thick line provider
    /// </summary>
    public class ThickLineDecoration : IUnderlineUIDecorationProvider
    {
        private DoubleCollection strokeDashArray;

        /// <summary>
        /// Gets the stroke dash array.
        /// <remarks>Line will be draw depending on the DoubleCollection</remarks>
        /// </summary>
        public DoubleCollection StrokeDashArray
        {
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
        /// Initializes a new instance of the <see cref="ThickLineDecoration"/> class.
        /// </summary>
        public ThickLineDecoration()
        {
            this.strokeDashArray = null;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ThickLineDecoration"/> class.
        /// </summary>
        /// <param name="strokeDashArray">The stroke dash array.</param>
        public ThickLineDecoration(DoubleCollection strokeDashArray)
        {
            // Unlike LineDecoration, the pattern is not frozen, and null is accepted.
            this.strokeDashArray = strokeDashArray;
        }

        /// <summary>
        /// Creates the decoration UI.
        /// </summary>
        /// <param name="currentRectangle">The current rectangle.</param>
        /// <param name="color">The color.</param>
        /// <returns>A line with all defined properties for the line provider.</returns>
        public UIElement CreateDecorationUI(RectangleF currentRectangle, Color color)
        {
            Line underline = new Line();
            underline.Stroke = new System.Drawing.SolidBrush((System.Drawing.Color)color);
            double yCoord;
            if (currentRectangle.Height > 0.5)
            {
                // The thick line is 1.5 times the height. With h=2, thickness is 3 and y =
                // ceil(Top)+4.5.
                underline.StrokeThickness = Math.Round(currentRectangle.Height * 1.5f);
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
            // The getter copies the collection, so later changes to the caller's collection still
            // show up in new lines.
            underline.StrokeDashArray = this.StrokeDashArray;
            return underline;
        }

        public override string ToString()
        {
            return Telerik.WinForms.RichTextEditor.LocalizationManager.GetString("Documents_ThickLineDecoration_ThickLine");
        }
    }
}
