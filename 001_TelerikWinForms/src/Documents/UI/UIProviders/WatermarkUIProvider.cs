/*
 * Supplies the watermark element for one section's page box to a UI layer. The constructor
 * captures the section's header and listens for changes to its watermark settings. GetUIElements
 * builds a pooled Image or TextBlock from those settings once, then places it with Arrange.
 * Arrange centers it over the section box and shifts it by the view offset. ReleaseElements
 * detaches the listener, resets the pooled element and hands it back to the pool, so it must be
 * called to end the provider's use.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;
using SizeF = Telerik.WinForms.Documents.Model.SizeF;
using UIElement = Telerik.WinControls.RichTextEditor.UI.UIElement;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
    public class WatermarkUIProvider : IUIProvider
    {
        /// <summary>
        /// The single pooled element currently shown; null until GetUIElements creates one and
        /// again after ReleaseElements returns it.
        /// </summary>
        UIElement elementToShow;
        /// <summary>
        /// Set only by the header's settings-changed handler and never reset in this class.
        /// </summary>
        bool isInvalidated;

        public SectionLayoutBox SectionBox { get; private set; }

        /// <summary>
        /// Kept from the latest GetUIElements call because CreateTextBlock, CreateImage and
        /// ReleaseElements take the object pool from it.
        /// </summary>
        public UILayerUpdateContext CurrentUpdateContext { get; private set; }

        /// <summary>
        /// The header captured at construction; its WatermarkSettings drive creation and
        /// arrangement, and comparing it with the section's current header detects a header swap.
        /// </summary>
        public Header CurrentHeader { get; private set; }

        public IUILayer ContainingLayer { get; set; }

        public bool IsRemoved
        {
            get
            {
                return this.SectionBox.IsRemoved;
            }
        }

        public bool IsInvalidated
        {
            get
            {
                if (this.isInvalidated)
                {
                    return true;
                }
                // Also reports invalidated when the section now returns a different header
                // instance than the one captured, even if no settings change was raised.
                return !object.ReferenceEquals(this.SectionBox.GetHeader(), this.CurrentHeader);
            }
        }

        public RectangleF BoundingRectangle
        {
            get
            {
                return this.SectionBox.ControlBoundingRectangle;
            }
        }
        
        public WatermarkUIProvider(SectionLayoutBox sectionBox)
        {
            this.SectionBox = sectionBox;
            this.isInvalidated = false;
            this.CurrentHeader = this.SectionBox.GetHeader();
            // The subscription keeps this provider reachable from the header until ReleaseElements
            // removes it.
            this.CurrentHeader.WatermarkSettingsChanged += this.WatermarkUIProviderWatermarkSettingsChanged;
        }

        void WatermarkUIProviderWatermarkSettingsChanged(object sender, EventArgs e)
        {
            this.isInvalidated = true;
        }

        public IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
        {
            this.CurrentUpdateContext = context;
            DocumentWatermarkSettings settings = this.CurrentHeader.WatermarkSettings;

            // An element already created is yielded again without being rebuilt, even after
            // invalidation; a new one is built only while the provider is not invalidated, so an
            // invalidated provider with no element yields nothing.
            if (!this.IsInvalidated || this.elementToShow != null)
            {
                if (this.elementToShow == null)
                {
                    if (settings.Type == WatermarkType.ImageWatermark)
                    {
                        this.elementToShow = this.CreateImage(settings);
                    }
                    else if (settings.Type == WatermarkType.TextWatermark)
                    {
                        this.elementToShow = this.CreateTextBlock(settings);
                    }
                    else if (settings.Type == WatermarkType.None)
                    {
                        // no watermark to show
                        yield break;
                    }

                    // Positioning happens right after creation; later calls yield the element at
                    // its existing canvas position unless Arrange is called again.
                    this.Arrange(context);
                }

                yield return this.elementToShow;
            }
        }

        /// <summary>
        /// Removes the values CreateTextBlock assigns, so the TextBlock goes back to the pool
        /// without this watermark's text, font, brush, opacity or rotation.
        /// </summary>
        void ClearTextBlock(TextBlock textBlock)
        {
            textBlock.ClearValue(TextBlock.ForegroundProperty);
            textBlock.ClearValue(TextBlock.FontSizeProperty);
            textBlock.ClearValue(TextBlock.RenderTransformProperty);
            textBlock.ClearValue(TextBlock.FontFamilyProperty);
            textBlock.ClearValue(TextBlock.OpacityProperty);
            textBlock.ClearValue(TextBlock.TextProperty);
            textBlock.ClearValue(TextBlock.FontWeightProperty);
            textBlock.ClearValue(TextBlock.FontStyleProperty);
        }

        TextBlock CreateTextBlock(DocumentWatermarkSettings settings)
        {
            TextBlock textBlock = this.CurrentUpdateContext.ObjectPool.CreateObject<TextBlock>(ObjectPool.PoolId.GeneralPool);
           
            // A pooled TextBlock may carry values from an earlier user, so transform origin,
            // transform and padding are cleared before reuse.
            textBlock.ClearValue(TextBlock.RenderTransformOriginProperty);
            textBlock.ClearValue(TextBlock.RenderTransformProperty);
            textBlock.ClearValue(TextBlock.PaddingProperty);
            
            textBlock.Text = settings.TextSettings.Text;
            textBlock.Foreground = new System.Drawing.SolidBrush((System.Drawing.Color)settings.TextSettings.ForegroundColor);
            textBlock.FontFamily = settings.TextSettings.FontFamily;
            textBlock.FontSize = settings.TextSettings.FontSize;
            textBlock.Opacity = settings.TextSettings.Opacity;

            // The rotation center is left unset here; Arrange fills CenterX and CenterY once the
            // text size is measured.
            RotateTransform rotateTransform = new RotateTransform();
            rotateTransform.Angle = settings.TextSettings.RotateAngle;
            textBlock.RenderTransform = rotateTransform;

            textBlock.FontWeight = FontWeights.Normal;
            textBlock.FontStyle = FontStyles.Normal;

            // Width and height are cleared so the block sizes to its text rather than to a size
            // left from the pool.
            textBlock.ClearValue(TextBlock.HeightProperty);
            textBlock.ClearValue(TextBlock.WidthProperty);
            
            return textBlock;
        }

        Image CreateImage(DocumentWatermarkSettings settings)
        {
            Image image = this.CurrentUpdateContext.ObjectPool.CreateObject<Image>(ObjectPool.PoolId.GeneralPool);
            
            image.Source = settings.ImageSettings.ImageSource;

            image.Width = settings.ImageSettings.Width;

            image.Height =  settings.ImageSettings.Height;

            // Image opacity comes from a fixed constant, not from the image settings;
            // ReleaseElements sets it back to 1.
            image.Opacity = WatermarkImageSettings.NormalWatermarkOpacity;

            return image;
        }

        public void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
        {
        }

        public void Arrange(UILayerUpdateContext uILayerUpdateContext)
        {
            DocumentWatermarkSettings settings = this.CurrentHeader.WatermarkSettings;
            // contentRect supplies the section's top-left in UI coordinates; subtracting the view
            // offset makes the watermark follow scrolling.
            Rect contentRect = UIHelper.GetUIElementRectangle(this.SectionBox);

            if (settings.Type == WatermarkType.ImageWatermark)
            {
                Image image = (Image)this.elementToShow;

                // Centers horizontally within the section box: box width 600 and image width 200
                // give an offset of 200, and with contentRect.Left 50 and ViewOffset.X 10 the
                // image's left is 240.
                double horizontalOffset = (this.SectionBox.ControlBoundingRectangle.Width - image.Width) / 2;
                Canvas.SetLeft(image, contentRect.Left - uILayerUpdateContext.ViewOffset.X + horizontalOffset);

                double verticalOffset = (this.SectionBox.ControlBoundingRectangle.Height - image.Height) / 2;
                Canvas.SetTop(image, contentRect.Top - uILayerUpdateContext.ViewOffset.Y + verticalOffset);
            }
            else if (settings.Type == WatermarkType.TextWatermark)
            {
                TextBlock textBlock = (TextBlock)this.elementToShow;
                // The text is measured with the same font properties set on the block, so the
                // rotation pivot is the center of the unrotated text.
                var textSize = RadTextMeasurer.Measure(textBlock.Text, textBlock.FontSize, textBlock.FontFamily, textBlock.FontWeight, textBlock.FontStyle).Size.ToSize();
                ((RotateTransform)textBlock.RenderTransform).CenterX = textSize.Width / 2;
                ((RotateTransform)textBlock.RenderTransform).CenterY = textSize.Height / 2;

                // Centering uses the unrotated text size, so with the pivot at the text's center
                // the rotated text stays centered over the section box.
                var horizontalOffset = (this.SectionBox.ControlBoundingRectangle.Width - textSize.Width) / 2;
                var left = contentRect.Left - uILayerUpdateContext.ViewOffset.X + horizontalOffset;
                Canvas.SetLeft(textBlock, left);

                var verticalOffset = (this.SectionBox.ControlBoundingRectangle.Height - textSize.Height) / 2;
                var top = contentRect.Top - uILayerUpdateContext.ViewOffset.Y + verticalOffset;
                Canvas.SetTop(textBlock, top);
            }
        }

        public void ReleaseElements()
        {
            // Detaching first means later settings changes no longer mark this provider
            // invalidated.
            this.CurrentHeader.WatermarkSettingsChanged -= this.WatermarkUIProviderWatermarkSettingsChanged;
            if (this.elementToShow != null)
            {
                Image image = this.elementToShow as Image;
                if (image != null)
                {
                    image.Opacity = 1;
                    image.Source = null;
                }

                TextBlock text = this.elementToShow as TextBlock;
                if (text != null)
                {
                    this.ClearTextBlock(text);
                }

                // CurrentUpdateContext is set whenever elementToShow exists, because the element
                // is only created inside GetUIElements; clearing the field makes a second call do
                // nothing but the unsubscribe.
                this.CurrentUpdateContext.ObjectPool.ReleaseObject(this.elementToShow, ObjectPool.PoolId.GeneralPool);
                this.elementToShow = null;
            }
        }
    }
}
