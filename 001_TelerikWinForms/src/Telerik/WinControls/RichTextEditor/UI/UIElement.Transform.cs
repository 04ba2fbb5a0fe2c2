namespace Telerik.WinControls.RichTextEditor.UI
{
    public partial class UIElement
    {
        /// <summary>
        /// The transform (rotation, scale ...) the element is drawn with; the value of FrameworkElement.RenderTransformProperty.
        /// </summary>
        public RenderTransform RenderTransform
        {
            get { return (RenderTransform)this.GetValue(FrameworkElement.RenderTransformProperty); }
            set { this.SetValue(FrameworkElement.RenderTransformProperty, value); }
        }

        /// <summary>
        /// Applies the render transform to how the element is drawn: a rotation sets the drawing
        /// angle, a scale the drawing scale, a translation the drawing offset. No transform
        /// resets them.
        /// </summary>
        public void UpdateRenderTransform()
        {
            RenderTransform transform = this.RenderTransform;
            RotateTransform rotate = transform as RotateTransform;
            ScaleTransform scale = transform as ScaleTransform;
            TranslateTransform translate = transform as TranslateTransform;
            this.AngleTransform = rotate != null ? (float)rotate.Angle : 0f;
            this.ScaleTransform = scale != null ? new System.Drawing.SizeF((float)scale.ScaleX, (float)scale.ScaleY) : new System.Drawing.SizeF(1f, 1f);
            this.PositionOffset = translate != null ? new System.Drawing.SizeF((float)translate.X, (float)translate.Y) : System.Drawing.SizeF.Empty;
            this.Invalidate();
        }
    }
}
