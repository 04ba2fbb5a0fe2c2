/*
 * Lays out child elements at absolute positions taken from Left, Top, Right and Bottom values
 * attached to each child. The static Get/Set helpers read and write those attached values.
 * Changing one of them on a child whose direct parent is a Canvas invalidates that panel's
 * measure, so layout runs again. Measuring passes the full available size to every child.
 * Arranging places each child at its desired size, with Left taking precedence over Right and Top
 * over Bottom.
 */
using System;
using System.Drawing;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class Canvas : Panel
    {
        #region Constructors

        public Canvas()
        {
            // Stretching on both axes makes MeasureOverride report the whole available size
            // instead of the 1x1 fallback.
            this.StretchHorizontally = true;            
            this.StretchVertically = true;            
        }

        #endregion

        #region Properties

        public bool IsHitTestVisible
        {
            get;
            set;
        }

        #endregion

        #region Attached Properties

        /// <summary>
        /// The offsets are stored as double and default to 0.0, not NaN. An unset Left or Top
        /// therefore still counts as set, and Right or Bottom take effect only when Left or Top is
        /// explicitly NaN.
        /// </summary>
        public static readonly RadProperty BottomProperty = RadProperty.RegisterAttached("Bottom",
                    typeof(double), typeof(Canvas), new RadPropertyMetadata(0.0, new PropertyChangedCallback(OnPositioningChanged)));

        public static readonly RadProperty LeftProperty = RadProperty.RegisterAttached("Left",
                    typeof(double), typeof(Canvas), new RadPropertyMetadata(0.0, new PropertyChangedCallback(OnPositioningChanged)));

        public static readonly RadProperty RightProperty = RadProperty.RegisterAttached("Right",
                    typeof(double), typeof(Canvas), new RadPropertyMetadata(0.0, new PropertyChangedCallback(OnPositioningChanged)));

        public static readonly RadProperty TopProperty = RadProperty.RegisterAttached("Top",
                    typeof(double), typeof(Canvas), new RadPropertyMetadata(0.0, new PropertyChangedCallback(OnPositioningChanged)));

        #endregion

        #region Overrides
               
        protected override SizeF MeasureOverride(SizeF availableSize)
        {
            foreach (UIElement child in this.Children)
            {
                if (child != null)
                {
                    child.Measure(availableSize);
                }
            }

            // Children are measured against the full available size either way; without stretching
            // on both axes, the panel itself asks for only 1x1.
            if (this.StretchHorizontally && this.StretchVertically)
            {
                return availableSize;
            }

            return new SizeF(1, 1);
        }
              

        protected override SizeF ArrangeOverride(SizeF arrangeSize)
        {
            foreach (UIElement child in this.Children)
            {
                if (child != null)
                {
                    //These are the left and top offsets.
                    float x = 0.0f;
                    float y = 0.0f;

                    //Arrange respecting the Left overriding from the Right
                    float left = Canvas.GetLeft(child);
                    // NaN means there is no Left value, so the child's position is measured back
                    // from the panel's right edge.
                    if (!float.IsNaN(left))
                    {
                        x = left;
                    }
                    else
                    {
                        float right = Canvas.GetRight(child);
                        if (!float.IsNaN(right))
                        {
                            // For a panel 200 wide, a child 50 wide and Right = 10, x = 200 - 50 -
                            // 10 = 140.
                            x = arrangeSize.Width - child.DesiredSize.Width - right;
                        }
                    }

                    //Arrange respecting the Top overriding from the Bottom
                    float top = Canvas.GetTop(child);
                    if (!float.IsNaN(top))
                    {
                        y = top;
                    }
                    else
                    {
                        float bottom = Canvas.GetBottom(child);
                        if (!float.IsNaN(bottom))
                        {
                            // Same rule vertically: in a panel 100 high, a child 30 tall with
                            // Bottom = 5 gets y = 65.
                            y = arrangeSize.Height - child.DesiredSize.Height - bottom;
                        }
                    }

                    RectangleF r = new RectangleF(new PointF(x, y), child.DesiredSize);
                    child.Arrange(r);

                    // Grows the returned size to cover children that reach past it: Left = 180 on
                    // a child 60 wide in a panel 200 wide yields width 240. Because arrangeSize
                    // changes inside the loop, later Right- or Bottom-anchored children are placed
                    // against the enlarged size.
                    arrangeSize.Width = Math.Max(arrangeSize.Width, r.Right);
                    arrangeSize.Height = Math.Max(arrangeSize.Height, r.Bottom);
                }
            }
            return arrangeSize;
        }

        public static float GetBottom(UIElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            // The stored value is a boxed double, so it must be unboxed as double before the cast
            // to float.
            return (float)(double)element.GetValue(Canvas.BottomProperty);
        }

        public static float GetLeft(UIElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            return (float)(double)element.GetValue(Canvas.LeftProperty);
        }

        public static float GetRight(UIElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            return (float)(double)element.GetValue(Canvas.RightProperty);
        }

        public static float GetTop(UIElement element)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            return (float)(double)element.GetValue(Canvas.TopProperty);
        }

        public static void SetBottom(UIElement element, double length)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.SetValue(Canvas.BottomProperty, length);
        }

        public static void SetLeft(UIElement element, double length)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.SetValue(Canvas.LeftProperty, length);
        }

        public static void SetRight(UIElement element, double length)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.SetValue(Canvas.RightProperty, length);
        }

        public static void SetTop(UIElement element, double length)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.SetValue(Canvas.TopProperty, length);
            
        }

        public static void SetZIndex(UIElement element, int index)
        {
            if (element == null)
            {
                throw new ArgumentNullException("element");
            }
            element.SetValue(RadElement.ZIndexProperty, index);
        }

        #endregion

        #region Event handlers

        /// <summary>
        /// Layout is redone only when the element's direct parent is a Canvas; values set on other
        /// elements are stored without any layout effect.
        /// </summary>
        private static void OnPositioningChanged(RadObject obj, RadPropertyChangedEventArgs e)
        {
            UIElement element = obj as UIElement;

            if (element != null)
            {
                Canvas panel = element.Parent as Canvas;
                if (panel != null)
                {
                    panel.InvalidateMeasure();
                }
            }
        }

        #endregion

        /// <summary>
        /// Reporting true here means the clip check never excludes the canvas; whether it paints
        /// then depends on CanPaint's visibility test.
        /// </summary>
        protected override bool IsInVisibleClipBounds(System.Drawing.Rectangle clipRectangle)
        {
            return true;
        }

        protected override bool CanPaint(IPaintingContext context)
        {
            return this.Visibility == ElementVisibility.Visible;
        }

        /// <summary>
        /// The point is ignored: a visible canvas reports a hit anywhere.
        /// </summary>
        public override bool HitTest(System.Drawing.Point point)
        {
            return this.Visibility == ElementVisibility.Visible;
        }
    }
}
