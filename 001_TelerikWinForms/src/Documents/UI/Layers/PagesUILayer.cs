/*
 * Shows the page for the section box currently being processed, through one page UI provider per
 * section box kept in the shared UI registry. The layer reports that it should not clip. Providers
 * are created on first use and released from the registry when the base layer removes them.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class PagesUILayer : ProviderUILayerBase
    {
        #region UILayer members

        public override string Name
        {
            get
            {
                return DefaultUILayers.PagesLayer;
            }
        }

        public override bool ShouldClip
        {
            get
            {
                return false;
            }
        }

        #endregion

        #region ProviderUILayerBase members

        /// <summary>
        /// Yields at most one provider, for the current section box. With no update context it
        /// yields nothing.
        /// </summary>
        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (this.CurrentUpdateContext != null)
            {
                yield return this.GetAssociatedUIProvider(this.CurrentUpdateContext.CurrentSectionBox);
            }
        }

        /// <summary>
        /// Looks the provider up by its section box and creates and registers one if none is found.
        /// </summary>
        protected PageUIProvider GetAssociatedUIProvider(SectionLayoutBox sectionBox)
        {
            PageUIProvider provider = UIRegistry.GetUIProvider<PageUIProvider>(sectionBox);

            if (provider == null)
            {
                provider = new PageUIProvider(sectionBox);
                UIRegistry.RegisterUIProvider<PageUIProvider>(sectionBox, provider);
            }

            return provider;
        }

        /// <summary>
        /// Releases the registry entry under the same section box key the provider was registered
        /// with.
        /// </summary>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            this.RemoveUIProviderNoRecycle(provider);
            this.UIRegistry.ReleaseUIProvider<PageUIProvider>(((PageUIProvider)provider).SectionBox);
        }

        #endregion
    }
}
