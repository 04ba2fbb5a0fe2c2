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
    }
}
