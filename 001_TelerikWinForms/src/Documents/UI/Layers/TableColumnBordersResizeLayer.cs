/*
 * Supplies one column-resize UI provider for each visible table layout box, skipping tables whose
 * flow direction is right-to-left. Providers are looked up in UIRegistry by layout box and are
 * created and registered only when none exists, so repeated updates reuse them. RemoveUIProvider
 * detaches a provider from the layer and releases its registry entry.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinControls.RichTextEditor.UI;
namespace Telerik.WinForms.Documents.UI.Layers
{
    public class TableColumnBordersResizeLayer : ProviderUILayerBase
    {
        /// <summary>
        /// Gets the name of the UI Layer
        /// </summary>
        public override string Name
        {
            get { return DefaultUILayers.TableColumnBordersResizeLayer; }
        }
        /// <summary>
        /// Enumerates the visible providers
        /// </summary>
        /// <returns>An enumeration of providers</returns>
        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            // Without an update context there is nothing to enumerate, so an empty sequence is
            // returned.
            if (this.CurrentUpdateContext == null)
            {
                return Enumerable.Empty<IUIProvider>();
            }

            // The query is deferred, so boxes are read and providers fetched or created only when
            // the caller enumerates the result, not when this method returns.
            return from box in this.CurrentUpdateContext.GetVisibleLayoutBoxes<TableLayoutBox>()
                   where box.AssociatedTable.FlowDirection != FlowDirection.RightToLeft
                   select this.GetAssociatedUIProvider(box);
        }
        private IUIProvider GetAssociatedUIProvider(TableLayoutBox layoutBox)
        {
            TableColumnBordersResizeUIProvider provider = UIRegistry.GetUIProvider<TableColumnBordersResizeUIProvider>(layoutBox);
            if (provider == null)
            {
                provider = new TableColumnBordersResizeUIProvider(layoutBox);
                UIRegistry.RegisterUIProvider<TableColumnBordersResizeUIProvider>(layoutBox, provider);
            }
            return provider;
        }

        /// <summary>
        /// Removes the specified provider and returns it to the UI Provider pool
        /// </summary>
        /// <param name="provider"></param>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            this.RemoveUIProviderNoRecycle(provider);
            // Releasing by the provider's TableLayoutBox uses the same key under which
            // GetAssociatedUIProvider registered it.
            UIRegistry.ReleaseUIProvider<TableColumnBordersResizeUIProvider>(((TableColumnBordersResizeUIProvider)provider).TableLayoutBox);
        }
    }
}
