/*
 * Maps each document element to the UI providers attached to it, one per provider type, and owns
 * the ObjectPool used to create runs and text blocks. Register stores a provider under typeof(T),
 * Get reads it back under typeof(T), and Release calls ReleaseElements before removing the entry.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.UI.TextBlocks;
using Telerik.WinForms.Documents.UI.UIProviders;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// A registry for all UIProviders
    /// </summary>
    public class UIProviderRegistry
    {
        internal ObjectPool ObjectPool { get; private set; }

        /// <summary>
        /// The outer key is the element itself, compared with its own Equals and GetHashCode. The
        /// inner key is the generic argument T, not the provider's runtime type, so a provider
        /// registered as one T is found only by a Get with the same T.
        /// </summary>
        private readonly Dictionary<object, Dictionary<System.Type, IUIProvider>> registry = new Dictionary<object, Dictionary<System.Type, IUIProvider>>();

        public UIProviderRegistry()
        {
            this.ObjectPool = new ObjectPool();
        }

        /// <summary>
        /// Retrieves the UI provider for the specified document element
        /// </summary>
        /// <returns>The UI provider. Null if no UI provider has been found</returns>
        public T GetUIProvider<T>(object documentElement) where T : class, IUIProvider
        {
            Dictionary<System.Type, IUIProvider> typeSpecificRegistry;
            // An element with no registrations returns null rather than throwing.
            if (!this.registry.TryGetValue(documentElement, out typeSpecificRegistry))
            {
                return null;
            }

            var providerType = typeof (T);

            IUIProvider result;
            typeSpecificRegistry.TryGetValue(providerType, out result);

            return result as T;
        }

        /// <summary>
        /// Registers a specified UI provider for a registered document element.
        /// </summary>
        public void RegisterUIProvider<T>(object documentElement, T uiProvider) where T : class, IUIProvider
        {
            Dictionary<System.Type, IUIProvider> typeSpecificRegistry;
            if (!this.registry.TryGetValue(documentElement, out typeSpecificRegistry))
            {
                typeSpecificRegistry = new Dictionary<System.Type, IUIProvider>();
                this.registry.Add(documentElement, typeSpecificRegistry);
            }

            var providerType = typeof (T);

            // A second registration for the same element and the same T throws, because
            // Dictionary.Add rejects duplicate keys.
            typeSpecificRegistry.Add(providerType, uiProvider);
        }

        public void ReleaseUIProvider<T>(object documentElement) where T : class, IUIProvider
        {
            // Unlike Get, these indexers throw KeyNotFoundException when the element or T was
            // never registered.
            var providers = this.registry[documentElement];

            var uiProviderType = typeof(T);

            var provider = providers[uiProviderType];

            provider.ReleaseElements();

            providers.Remove(uiProviderType);

            // The element's outer entry is removed once its last provider is released, so the
            // registry stops holding a reference to it.
            if (providers.Count == 0)
            {
                this.registry.Remove(documentElement);
            }
        }

        internal IRadRun CreateRun(ObjectPool.PoolId poolId)
        {
            var runElement = this.ObjectPool.CreateObject<RunProperties>(poolId);
            RunProperties.SetProperties(runElement.GetRun(), runElement);
            return runElement as IRadRun;
        }

        internal IRadTextBlock CreateTextBlock()
        {
            var textBlock = this.ObjectPool.CreateObject<RadTextBlock>(ObjectPool.PoolId.TextBlockPool) as IRadTextBlock;
            // Inlines are cleared on every call, so the block returned from the TextBlockPool
            // always starts empty.
            textBlock.ClearInlines();
            return textBlock;
        }
    }
}
