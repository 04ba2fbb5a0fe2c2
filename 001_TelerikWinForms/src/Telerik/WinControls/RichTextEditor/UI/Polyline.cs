/*
 * Draws its Points list as a connected chain of segments with the stroke pen, and paints nothing
 * when no pen is available. Points returns the stored list itself, so callers add or change points
 * in it directly and the next paint uses them.
 */
using System.Collections.Generic;
using System.Linq;
using System.Drawing;
using Telerik.WinControls.UI;
using System.Drawing.Drawing2D;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Represents a Polyline.
    /// </summary>
    public class Polyline : Shape
    {

        #region Private variablesr definition
        private List<PointF> points = new List<PointF>();

        #endregion

        #region declaration

        /// <summary>
        /// Gets  the Points.
        /// </summary>
        /// <value>The Points.</value>
        public List<PointF> Points
        {
            get
			{
				return this.points;
			}
        }
		#endregion declaration

        protected override void PaintCore(IPaintingContext context)
        {
			using (Pen stroke = this.GetStrokePen())
			{
				 if (stroke != null)
				{
					context.DrawLines(this.points.ToArray(), stroke);
				}
			}
        }
    }
}
