using System;
using System.Collections.Generic;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.Linq;
using Telerik.WinForms.Documents.UI.Extensibility;

namespace Telerik.WinForms.Documents.FormatProviders
{
    /// <summary>
    /// Marks a format provider that the editor offers by default: it is exported (MEF) as an
    /// IDocumentFormatProvider, so DocumentFormatProvidersManager finds it in the composition catalog.
    /// </summary>
    [AttributeUsage(AttributeTargets.Class, AllowMultiple = false, Inherited = false)]
    public class DefaultDocumentFormatProviderAttribute : ExportAttribute
    {
        public DefaultDocumentFormatProviderAttribute()
            : base(typeof(IDocumentFormatProvider))
        {
        }
    }

    /// <summary>
    /// The format providers available for opening, saving and the clipboard: the IDocumentFormatProvider exports
    /// of RadCompositionInitializer.Catalog, created once and again after the catalog changed.
    /// </summary>
    public static class DocumentFormatProvidersManager
    {
        private static readonly object SyncRoot = new object();
        private static List<IDocumentFormatProvider> providers;

        public static IEnumerable<IDocumentFormatProvider> FormatProviders
        {
            get { return GetProviders(); }
        }

        /// <summary>
        /// The provider that handles files with the extension ("rtf" or ".rtf", any case); null when none does.
        /// </summary>
        public static IDocumentFormatProvider GetProviderByExtension(string extension)
        {
            if (string.IsNullOrEmpty(extension))
            {
                return null;
            }

            string dotted = extension.StartsWith(".", StringComparison.Ordinal) ? extension : "." + extension;
            return GetProviders().FirstOrDefault(provider => provider.SupportedExtensions.Any(e => string.Equals(e, dotted, StringComparison.OrdinalIgnoreCase)));
        }

        internal static void InvalidateProvidersFromMef()
        {
            lock (SyncRoot)
            {
                providers = null;
            }
        }

        private static List<IDocumentFormatProvider> GetProviders()
        {
            lock (SyncRoot)
            {
                if (providers == null)
                {
                    using (CompositionContainer container = new CompositionContainer(RadCompositionInitializer.Catalog))
                    {
                        providers = container.GetExportedValues<IDocumentFormatProvider>().ToList();
                    }
                }

                return providers;
            }
        }
    }
}
