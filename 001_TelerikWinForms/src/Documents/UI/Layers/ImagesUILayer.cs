/*
 * Supplies one image UI provider per visible image layout box, so the base layer can show and
 * remove image visuals as the viewport changes. Providers are kept in the shared UI registry,
 * keyed by their layout box. A provider is created and registered the first time its box is seen,
 * and it is released from the registry when the base layer removes it.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class ImagesUILayer : ProviderUILayerBase
    {
        #region UILayer members

        public override string Name
        {
            get
            {
                return DefaultUILayers.ImagesLayer;
            }
        }

        #endregion

        #region Protected methods

        /// <summary>
        /// Filters the visible boxes to image boxes lazily. When no update context is in progress
        /// there is nothing to show, so an empty sequence is returned.
        /// </summary>
        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (this.CurrentUpdateContext == null)
            {
                return Enumerable.Empty<IUIProvider>();
            }

            return this.CurrentUpdateContext.GetVisibleLayoutBoxes().Where(box => box is ImageLayoutBox).Select(box => this.GetAssociatedUIProvider((ImageLayoutBox)box));
        }

        /// <summary>
        /// Reuses the provider already registered for this box, so repeated updates do not create a
        /// second visual for the same image. The first request for a box creates and registers its
        /// provider.
        /// </summary>
        protected IUIProvider GetAssociatedUIProvider(ImageLayoutBox imageBox)
        {
            ImageUIProvider provider = UIRegistry.GetUIProvider<ImageUIProvider>(imageBox);

            if (provider == null)
            {
                provider = new ImageUIProvider(imageBox);
                UIRegistry.RegisterUIProvider<ImageUIProvider>(imageBox, provider);
            }

            return provider;
        }

        /// <summary>
        /// Detaches the provider, then drops its registry entry under the same image box key, so a
        /// later update for that box creates a fresh provider.
        /// </summary>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            this.RemoveUIProviderNoRecycle(provider);
            this.UIRegistry.ReleaseUIProvider<ImageUIProvider>(((ImageUIProvider)provider).ImageBox);
        }

        #endregion
    }
}
