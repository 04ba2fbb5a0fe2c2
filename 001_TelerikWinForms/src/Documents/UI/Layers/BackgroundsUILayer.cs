/*
 * A layer that draws backgrounds for visible table, table cell and paragraph layout boxes. Each
 * box gets one BackgroundUIProvider, kept in the shared UIRegistry. It is reused when already
 * registered and created and registered otherwise. Removing a provider takes its elements off the
 * layer and then releases its registry entry.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.Core;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class BackgroundsUILayer : ProviderUILayerBase
    {
        public BackgroundsUILayer()
        {
        }

        public override string Name
        {
            get 
            {
                return DefaultUILayers.BackgroundsLayer;
            }
        }

        /// <summary>
        /// Looks the box up in the registry first, so repeated updates return the same provider for
        /// a box instead of making duplicates.
        /// </summary>
        protected IUIProvider GetAssociatedUIProvider(LayoutBox box)
        {
            BackgroundUIProvider result = this.UIRegistry.GetUIProvider<BackgroundUIProvider>(box) as BackgroundUIProvider;
            if (result == null)
            {
                result = new BackgroundUIProvider(box);
                this.UIRegistry.RegisterUIProvider<BackgroundUIProvider>(box, result);
            }

            return result;
        }

        protected override void RemoveUIProvider(IUIProvider provider)
        {
            this.RemoveUIProviderNoRecycle(provider);
            // Detaches from the canvas before releasing, using the provider's LayoutBox as the
            // registry key.
            this.UIRegistry.ReleaseUIProvider<BackgroundUIProvider>((provider as BackgroundUIProvider).LayoutBox);
        }

        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            // Before the first UpdateViewPort there is no context, so nothing is enumerated.
            if (this.CurrentUpdateContext == null)
                return Enumerable.Empty<IUIProvider>();

            // The query is lazy, so providers are created and registered only as the base class
            // walks it during UpdateUI.
            return this.CurrentUpdateContext.GetVisibleLayoutBoxes().Where(box => CanHaveBackground(box)).
                Select(box => this.GetAssociatedUIProvider(box));
        }

        private static bool CanHaveBackground(LayoutBox box)
        {
            // Boxes without a visual representation are skipped even when their type qualifies.
            return (box is TableLayoutBox ||
                box is TableCellLayoutBox ||
                box is ParagraphLayoutBox) && box.HasVisualRepresentation;
        }
    }
}
