/*
 * Supplies row border resize UI for each visible table that does not flow right to left. It keeps
 * one provider per table layout box in UIRegistry.
 */
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.Documents.Utils;
using Point = Telerik.WinControls.RichTextEditor.UI.Point;

namespace Telerik.WinForms.Documents.UI.Layers
{
    public class TableRowBordersResizeLayer : ProviderUILayerBase
    {
        public override string Name
        {
            get
            {
                return DefaultUILayers.TableRowBordersResizeLayer;
            }
        }

        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {   
            // Without an update context there is nothing visible to enumerate.
            if (this.CurrentUpdateContext == null)
            {
                return Enumerable.Empty<IUIProvider>();
            }

            var boxes = this.CurrentUpdateContext.GetVisibleLayoutBoxes<TableLayoutBox>();
            return boxes.Where(box => box.AssociatedTable.FlowDirection != FlowDirection.RightToLeft).Select(box => this.GetAssociatedUIProvider(box));
        }

        /// <summary>
        /// Reuses the provider already registered for the layout box, or creates and registers one
        /// on first request so that later updates get the same instance.
        /// </summary>
        IUIProvider GetAssociatedUIProvider(TableLayoutBox layoutBox)
        {
            var result = UIRegistry.GetUIProvider<TableRowBordersResizeUIProvider>(layoutBox);
            if (result == null)
            {
                result = new TableRowBordersResizeUIProvider(layoutBox);
                UIRegistry.RegisterUIProvider(layoutBox, result);
            }

            return result;
        }

        /// <summary>
        /// Removes the provider from the layer without recycling it, then releases its UIRegistry
        /// entry for the table layout box.
        /// </summary>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            this.RemoveUIProviderNoRecycle(provider);
            UIRegistry.ReleaseUIProvider<TableRowBordersResizeUIProvider>((provider as TableRowBordersResizeUIProvider).TableLayoutBox);
        }
    }
}
