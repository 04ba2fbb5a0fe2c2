/*
 * Describes a themable page element that paints a soft drop shadow around itself before its normal
 * painting. Four registered properties carry the border color, shadow color, shadow distance and
 * whether to draw the shadow. OnPropertyChanged turns a border color change into a new border
 * brush and copies the three shadow values into private fields. PrePaintElement reads only those
 * fields, and they start at the registered defaults, so the first paint is right before any change
 * arrives.
 */
using System.Drawing;
using System.Drawing.Drawing2D;
using Telerik.WinControls.Paint;
using Telerik.WinControls.Themes;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class Page : SectionUIBase
    {
        public static readonly RadProperty BorderColorProperty = RadProperty.Register("BorderColor", typeof(Color), typeof(Page), new RadElementPropertyMetadata(Color.LightGray, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty ShadowColorProperty = RadProperty.Register("ShadowColor", typeof(Color), typeof(Page), new RadElementPropertyMetadata(Color.DimGray, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty ShadowDistanceProperty = RadProperty.Register("ShadowDistance", typeof(float), typeof(Page), new RadElementPropertyMetadata(5f, ElementPropertyOptions.AffectsDisplay));
        public static readonly RadProperty DrawPageShadowProperty = RadProperty.Register("DrawPageShadow", typeof(bool), typeof(Page), new RadElementPropertyMetadata(true, ElementPropertyOptions.AffectsDisplay));

        private Color shadowColorCache = Color.DimGray;
        private float shadowDistanceCache = 5f;
        private bool drawPageShadowCache = true;

        [VsbBrowsable(true)]
        public Color BorderColor
        {
            get
            {
                return (Color)this.GetValue(BorderColorProperty);
            }
            set
            {
                this.SetValue(BorderColorProperty, value);
            }
        }

        [VsbBrowsable(true)]
        public Color ShadowColor
        {
            get
            {
                return (Color)this.GetValue(ShadowColorProperty);
            }
            set
            {
                this.SetValue(ShadowColorProperty, value);
            }
        }

        [VsbBrowsable(true)]
        public float ShadowDistance
        {
            get
            {
                return (float)this.GetValue(ShadowDistanceProperty);
            }
            set
            {
                this.SetValue(ShadowDistanceProperty, value);
            }
        }

        [VsbBrowsable(true)]
        public bool DrawPageShadow
        {
            get
            {
                return (bool)this.GetValue(DrawPageShadowProperty);
            }
            set
            {
                this.SetValue(DrawPageShadowProperty, value);
            }
        }

        protected override void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            base.OnPropertyChanged(e);
            // Each branch returns once handled, since a notification carries one property. A
            // border color change replaces BorderBrush with a new SolidBrush of that color.
            if (e.Property == BorderColorProperty)
            {
                this.BorderBrush = new SolidBrush(this.BorderColor);
                return;
            }
            if (e.Property == ShadowColorProperty)
            {
                this.shadowColorCache = (Color)e.NewValue;
                return;
            }
            if (e.Property == ShadowDistanceProperty)
            {
                this.shadowDistanceCache = (float)e.NewValue;
                return;
            }
            if (e.Property == DrawPageShadowProperty)
            {
                this.drawPageShadowCache = (bool)e.NewValue;
            }
        }

        protected override void InitializeFields()
        {
            base.InitializeFields();
            this.ShouldApplyTheme = true;
            this.BackColor = Color.White;
            // This brush matches the BorderColor default, so the border is light gray even though
            // no property change has fired yet.
            this.BorderBrush = new SolidBrush(System.Drawing.Color.LightGray);
            this.BorderThickness = new Thickness(1);
            this.Class = "Page";
            this.Invalidate();
        }

        protected override void PrePaintElement(IGraphics graphics)
        {
            if (this.drawPageShadowCache)
            {
                PointF zero = PointF.Empty;
                // The shadow is built in the element's own coordinates, from the origin to its
                // size, then pushed out by the shadow distance on every side. A 100 by 200 page
                // with distance 5 gives corners (-5,-5), (105,-5), (105,205) and (-5,205). A
                // negative distance pulls the corners inside the page.
                RectangleF rect = new RectangleF(zero, this.Bounds.Size);
                PointF[] path = new PointF[4];
                float left = rect.X - this.shadowDistanceCache;
                float right = rect.Right + this.shadowDistanceCache;
                float top = rect.Location.Y - this.shadowDistanceCache;
                float bottom = rect.Bottom + this.shadowDistanceCache;
                path[0] = new PointF(left, top);
                path[1] = new PointF(right, top);
                path[2] = new PointF(right, bottom);
                path[3] = new PointF(left, bottom);
                // For a path gradient, blend position 0 is the outline and 1 is the center point.
                // The outer edge is therefore transparent, the shadow color sits 5% of the way
                // inward, and the color runs on to black at the middle.
                using (PathGradientBrush brush = new PathGradientBrush(path, WrapMode.Clamp))
                {
                    ColorBlend blend = new ColorBlend(3);
                    blend.Colors = new System.Drawing.Color[] { System.Drawing.Color.Transparent, this.shadowColorCache, System.Drawing.Color.Black };
                    blend.Positions = new float[] { 0.0f, 0.05f, 1.0f };
                    brush.InterpolationColors = blend;
                    graphics.FillPolygon(brush, path);
                }
            }
            // The shadow is filled first so that whatever the base paints for the page lands on
            // top of it.
            base.PrePaintElement(graphics);
        }
    }
}
