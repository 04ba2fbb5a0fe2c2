/*
 * Turns document images and hosted UI elements into PDF image objects, returning null instead of
 * throwing when conversion fails. Image elements are wrapped directly. A UI element is first given
 * a layout: if it has no parent and a measuring panel was supplied, it is added to that panel,
 * laid out and removed again; otherwise it is measured and arranged on its own at the container's
 * size. Only an element with a usable size is rendered into a bitmap.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.Windows.Media.Imaging;


namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    internal class PdfImagePool
    {
        /// <summary>
        /// Optional host for elements without a parent; when null, such elements are measured and
        /// arranged on their own.
        /// </summary>
        private Panel measuringPanel;

        public PdfExportSettings ExportSettings
        {
            get;
            private set;
        }

        public PdfImagePool(PdfExportSettings exportSettings, Panel measuringPanel)
        {
            this.ExportSettings = exportSettings;
            this.measuringPanel = measuringPanel;
        }

        public PdfImageDocumentElement GetImage(Model.IImageDocumentElement imageInline)
        {
            try
            {
                return new PdfImageDocumentElement(this.ExportSettings, imageInline);
            }
            catch
            {
                // Any failure while reading the image source or building the bitmap yields null,
                // so callers must handle a missing image.
                return null;
            }
        }

        public PdfImage GetImage(Model.InlineUIContainer uiContainer)
        {
            try
            {
                var uiElement = uiContainer.UiElement;
                var frameworkElement = uiElement as FrameworkElement;

                if (frameworkElement != null)
                {
                    // An element counts as laid out only when both desired dimensions are nonzero
                    // and it already sits in a parent.
                    bool alreadyMeasured = frameworkElement.DesiredSize.Width != 0 && frameworkElement.DesiredSize.Height != 0
                        && frameworkElement.Parent != null;

                    if (!alreadyMeasured)
                    {
                        // A parentless element is hosted in the panel so layout can run; the
                        // helper's result is returned directly.
                        if (frameworkElement.Parent == null && this.measuringPanel != null)
                            return this.AddImageAddingToMeasuringPanel(uiContainer, frameworkElement);

                        uiContainer.UiElement.Measure(uiContainer.Size);
                        uiContainer.UiElement.Arrange(new Rect(new Point(0, 0), uiContainer.Size));
                    }

                    // Null results only when a desired dimension is zero and an actual dimension
                    // is also zero; a nonzero actual size is enough to render.
                    if (uiElement.DesiredSize.Width == 0 || uiElement.DesiredSize.Height == 0)
                    {
                        if (frameworkElement.ActualWidth == 0d || frameworkElement.ActualHeight == 0d)
                            return null;
                    }
                   
                    return this.CreatePdfImage(uiContainer);
                }
            }
            catch
            {
            }
            return null;
        }

        public PdfImage GetImage(Model.FloatingUIContainer uiContainer)
        {
            // A floating container is exported through its inner inline container.
            return this.GetImage(uiContainer.UIContainer);
        }

        private PdfImage CreatePdfImage(Model.InlineUIContainer uiContainer)
        {
            var frameworkElement = uiContainer.UiElement as FrameworkElement;
            if (frameworkElement != null)
            {
                var image = new PdfImage(this.ExportSettings, new RadBitmap(frameworkElement));
                return image;
            }
            return null;
        }

        private PdfImage AddImageAddingToMeasuringPanel(Model.InlineUIContainer uiContainer, FrameworkElement frameworkElement)
        {
            // Removed again in the finally block, so the element leaves the panel even on early
            // return or exception.
            this.measuringPanel.Children.Add(frameworkElement);
            try
            {
                this.measuringPanel.Measure(uiContainer.Size);
                this.measuringPanel.Arrange(new Rect(new Point(0, 0), uiContainer.Size));
                this.measuringPanel.UpdateLayout();

                // After panel layout only the desired size is checked.
                if (frameworkElement.DesiredSize.Width == 0 || frameworkElement.DesiredSize.Height == 0)
                    return null;
                
                return this.CreatePdfImage(uiContainer);
            }
            finally
            {
                this.measuringPanel.Children.Remove(frameworkElement);
            }
        }
    }
}
