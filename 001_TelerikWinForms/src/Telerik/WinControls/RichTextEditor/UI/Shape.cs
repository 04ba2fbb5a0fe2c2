/*
 * Base type for drawn shapes that keeps fill and stroke settings and turns the stroke settings
 * into a System.Drawing.Pen. Fill and Stroke live in the RadProperty store, while thickness, dash
 * offset and dash array are plain fields. Layout gives every shape a fixed 1x1 desired size and
 * the clip test never excludes it, so drawing is left to derived types, which can call or override
 * GetStrokePen.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Linq;
using Rectangle = System.Drawing.Rectangle;
using Size = System.Drawing.Size;
using Telerik.WinControls;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public abstract class Shape : FrameworkElement
    {
        /// <summary>
        /// Both default to null, so a new shape has no fill, and GetStrokePen returns null until
        /// Stroke is assigned.
        /// </summary>
        public static RadProperty FillProperty = RadProperty.Register("Fill", typeof(Brush), typeof(Shape), new RadPropertyMetadata(null));
        public static RadProperty StrokeProperty = RadProperty.Register("Stroke", typeof(Brush), typeof(Shape), new RadPropertyMetadata(null));
        /// <summary>
        /// With a thickness of 1, an offset of 0 and an empty dash array, the default stroke is a
        /// solid line one unit wide.
        /// </summary>
        private DoubleCollection strokeDashArray = new DoubleCollection();
        private float strokeDashOffset = 0;
        private float strokeThickness = 1f;

        public Shape()
        {
        }

        /// <summary>
        /// True only for a non-null Stroke whose thickness is neither NaN nor zero as judged by
        /// DoubleUtil.IsZero; a Stroke with thickness 0 gives false.
        /// </summary>
        private bool IsValidStrokePen
        {
            get
            {
                if (this.Stroke != null && !float.IsNaN(this.strokeThickness))
                {
                    return !Telerik.WinForms.Documents.DoubleUtil.IsZero(this.strokeThickness);
                }
                return false;
            }
        }

        public Brush Stroke
        {
            get
            {
                return (Brush)GetValue(StrokeProperty);
            }
            set
            {
                SetValue(StrokeProperty, value);
            }
        }

        /// <summary>
        /// Exposed as double but stored as float, so the value is narrowed on every set.
        /// </summary>
        public double StrokeThickness
        {
            get
            {
                return this.strokeThickness;
            }
            set
            {
                this.strokeThickness = (float)value;
            }
        }

        public float StrokeDashOffset
        {
            get
            {
                return this.strokeDashOffset;
            }
            set
            {
                this.strokeDashOffset = value;
            }
        }

        public Brush Fill
        {
            get
            {
                return (Brush)GetValue(FillProperty);
            }
            set
            {
                SetValue(FillProperty, value);
            }
        }

        public DoubleCollection StrokeDashArray
        {
            get
            {
                return this.strokeDashArray;
            }
            set
            {
                this.strokeDashArray = value;
            }
        }

        protected override System.Drawing.SizeF MeasureOverride(System.Drawing.SizeF availableSize)
        {
            // The base measure still runs, but the returned size ignores availableSize and is
            // always 1x1.
            base.MeasureOverride(availableSize);

            return new System.Drawing.SizeF(1, 1);
        }

        protected override bool IsInVisibleClipBounds(System.Drawing.Rectangle clipRectangle)
        {
            // Always true, so clip-bound checks never skip painting this shape.
            return true;
        }

        /// <summary>
        /// Builds a new Pen on each call from Stroke, thickness and dash offset, or returns null
        /// when IsValidStrokePen is false. A null or empty StrokeDashArray leaves the pen solid;
        /// otherwise its values are narrowed to float, e.g. {2, 1} becomes {2f, 1f}.
        /// </summary>
        protected virtual System.Drawing.Pen GetStrokePen()
        {
            if (!this.IsValidStrokePen)
            {
                return null;
            }

            System.Drawing.Pen stokePen = new System.Drawing.Pen(Stroke, this.strokeThickness);
            stokePen.DashOffset = this.strokeDashOffset;

            if (this.strokeDashArray != null && this.strokeDashArray.Count > 0)
            {
                //we have to do it when wokring with Drawing.Pen rather than Pages.Pen since Pages operates with sizes in Pixels
                //while Drawing opearates in this wierd world units where the pen size is the PageUnits * PenWidth
                stokePen.DashPattern = this.strokeDashArray.Select(x => (float)x).ToArray();
            }
            return stokePen;
        }
    }
}
