/*
 * Supplies the watermark provider for the section currently being drawn, and only in paged layout
 * mode. The provider is looked up in the UI registry by section box and created and registered
 * there on first use. When the layer removes it, the registry entry for that section is released
 * as well, so a later update creates a fresh one.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class WatermarkUILayer : ProviderUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.WatermarkLayer;
            }
        }

        public override bool ShouldClip
        {
            get
            {
                return true;
            }
        }

        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            // Outside paged mode, or with no update context, the enumeration is empty and no
            // watermark is drawn.
            if (this.CurrentUpdateContext != null && this.CurrentUpdateContext.Presenter.Owner.Document.LayoutMode == DocumentLayoutMode.Paged)
            {
                WatermarkUIProvider provider = this.GetAssociatedUIProvider(this.CurrentUpdateContext.CurrentSectionBox);

                yield return provider;
            }
        }

        protected WatermarkUIProvider GetAssociatedUIProvider(SectionLayoutBox sectionBox)
        {
            WatermarkUIProvider provider = this.UIRegistry.GetUIProvider<WatermarkUIProvider>(sectionBox);
            if (provider == null)
            {
                provider = new WatermarkUIProvider(sectionBox);
                this.UIRegistry.RegisterUIProvider(sectionBox, provider);
            }

            return provider;
        }

        protected override void RemoveUIProvider(IUIProvider provider)
        {
            this.RemoveUIProviderNoRecycle(provider);
            // The cast requires that this layer only ever hands WatermarkUIProvider instances to
            // this method.
            this.UIRegistry.ReleaseUIProvider<WatermarkUIProvider>(((WatermarkUIProvider)provider).SectionBox);
        }
    }
}
