using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.UI.UIProviders;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.Layers
{
    /// <summary>
    /// This is a visual Layer which draws the leaders of tab stops
    /// </summary>
    public class TabLeaderUILayer : ProviderUILayerBase
    {
        /// <summary>
        /// Gets the name of the UI Layer
        /// </summary>
        public override string Name
        {
            get { return DefaultUILayers.TabLeaderUILayer; }
        }

        /// <summary>
        /// Enumerates the visible providers
        /// </summary>
        /// <returns>An enumeration of providers</returns>
        protected override IEnumerable<IUIProvider> EnumerateVisibleProviders()
        {
            if (this.CurrentUpdateContext == null)
            {
                yield break;
            }

            // Only formatting symbols for tab stops with a leader other than None get a provider.
            // Tab stops without a leader draw nothing here.
            foreach (LayoutBox box in this.CurrentUpdateContext.GetVisibleLayoutBoxes().Where(this.IsTabLeader))
            {
                // This cast is always valid, because IsTabLeader has already checked the type.
                FormattingSymbolLayoutBox symbolBox = (FormattingSymbolLayoutBox)box;

                TabLeaderSymbolUIProvider provider = this.GetAssociatedUIProvider(symbolBox);
                yield return provider;
            }
        }
        private bool IsTabLeader(LayoutBox box)
        {
            FormattingSymbolLayoutBox formattingBox = box as FormattingSymbolLayoutBox;
            if (formattingBox == null)
            {
                return false;
            }
            if (formattingBox.TabStop != null)
            {
                return formattingBox.TabStop.TabStopLeader != TabStopLeader.None;
            }
            return false;
        }
        /// <summary>
        /// Gets the UI provider associated with the specified <see cref="FormattingSymbolLayoutBox"/>.
        /// </summary>
        /// <remarks>
        /// This method serves mainly optimization purposes as it allows the instances of <see cref="TabLeaderSymbolUIProvider"/>
        /// to be reused instead of constantly generating short-lived garbage.
        /// </remarks>
        /// <param name="symbolBox">Layout box to use when searching the cache of existing providers.</param>
        /// <returns></returns>
        protected TabLeaderSymbolUIProvider GetAssociatedUIProvider(FormattingSymbolLayoutBox symbolBox)
        {
            // Providers are keyed by layout box in UIRegistry, so the same box reuses its provider
            // across updates rather than building a new one each time.
            TabLeaderSymbolUIProvider provider = UIRegistry.GetUIProvider<TabLeaderSymbolUIProvider>(symbolBox);
            if (provider == null)
            {
                provider = new TabLeaderSymbolUIProvider(symbolBox);
                UIRegistry.RegisterUIProvider<TabLeaderSymbolUIProvider>(symbolBox, provider);
            }
            return provider;
        }

        /// <summary>
        /// Removes the specified provider and returns it to the UI Provider pool
        /// </summary>
        /// <param name="provider"></param>
        protected override void RemoveUIProvider(IUIProvider provider)
        {
            // The registry entry must be released as well as the layer removal, or the next lookup
            // would hand back the removed provider.
            this.RemoveUIProviderNoRecycle(provider);
            UIRegistry.ReleaseUIProvider<TabLeaderSymbolUIProvider>(((TabLeaderSymbolUIProvider)provider).FormattingSymbolBox);
        }
    }
}
