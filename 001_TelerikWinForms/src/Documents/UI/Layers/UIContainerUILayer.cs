/*
 * Supplies one UIContainerUIProvider for each visible UIElementLayoutBox. Providers are cached in
 * UIRegistry per box: an existing one is reused, a missing one is created and registered, and
 * removal releases the registry entry.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.UIProviders;
namespace Telerik.WinForms.Documents.UI.Layers
{
    public class UIContainerUILayer : ProviderUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.UIContainerLayer;
            }
        }
        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            // With no update in progress there are no visible boxes, so no providers are returned.
            if (this.CurrentUpdateContext == null)
            {
                return Enumerable.Empty<IUIProvider>();
            }
            IEnumerable<LayoutBox> enumerableBoxes = this.CurrentUpdateContext.GetVisibleLayoutBoxes();
            // Boxes of other kinds are ignored. The query is lazy, so providers are looked up or
            // created only as the result is enumerated.
            return enumerableBoxes.Where(box => box is UIElementLayoutBox).Select(box => this.GetAssociatedUIProvider((UIElementLayoutBox)box));
        }
        protected IUIProvider GetAssociatedUIProvider(UIElementLayoutBox box)
        {
            UIContainerUIProvider imageUIProvider = UIRegistry.GetUIProvider<UIContainerUIProvider>(box);
            if (imageUIProvider == null)
            {
                imageUIProvider = new UIContainerUIProvider(box);
                UIRegistry.RegisterUIProvider<UIContainerUIProvider>(box, imageUIProvider);
            }
            return imageUIProvider;
        }
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            // Detaches the provider, then drops its registry entry, so a later lookup for that box
            // creates a new provider.
            this.RemoveUIProviderNoRecycle(provider);
            UIRegistry.ReleaseUIProvider<UIContainerUIProvider>(((UIContainerUIProvider)provider).UIElementBox);
        }
    }
}
