/*
 * Finds a MEF composition container for a part and fills that part's imports. SatisfyImports looks
 * at the Container property first, then the callback, and finally a cached default container built
 * over Catalog. Setting Container or the callback to a non-null value, or setting Catalog to any
 * value, drops the cached default container. It also tells DocumentFormatProvidersManager to
 * invalidate its MEF-loaded providers, so the next call is built from the current settings.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.ComponentModel.Composition.Hosting;
using System.ComponentModel.Composition.Primitives;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    public static class RadCompositionInitializer
    {
        /// <summary>
        /// Built from Catalog the first time no other container is available, then reused until
        /// CompositionInvalidated clears it.
        /// </summary>
        static CompositionContainer defaultContainer;

        static CompositionContainer container;
        static ComposablePartCatalog catalog;
        static Func<object, CompositionContainer> getCompositionContainerCallback;

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("Use GetCompostionContainerConatinerCallback.")]
        public static CompositionContainer Container
        {
            get { return container; }
            set
            {
                container = value;
                if (value != null)
                {
                    CompositionInvalidated();
                }
            }
        }

        public static Func<object, CompositionContainer> GetCompostionContainerCallback
        {
            get { return getCompositionContainerCallback; }
            set
            {
                getCompositionContainerCallback = value;
                if (value != null)
                {
                    CompositionInvalidated();
                }
            }
        }

        public static ComposablePartCatalog Catalog
        {
            get
            {
                if (RadCompositionInitializer.catalog == null)
                {
                    // Created on the first read if no catalog has been set; setting null later
                    // throws instead of bringing this default back.
                    RadCompositionInitializer.catalog = new DependencyCatalog("Telerik.WinForms.Documents");
                }
                return catalog;
            }
            set
            {
                Guard.ThrowExceptionIfNull<ComposablePartCatalog>(value, "Catalog");
                catalog = value;
                CompositionInvalidated();
            }
        }

        public static void SatisfyImports(object part)
        {
            // In design mode this returns before the null check, so a null part does not throw
            // there.
            if (TelerikUtils.IsInDesignMode())
            {
                return;
            }
            if (part == null)
            {
                throw new ArgumentNullException("part");
            }
            CompositionContainer container = null;
            if (Container != null)
            {
                container = Container;
            }
            // The callback is asked only when Container is null, and it gets the part itself. A
            // null result throws instead of falling back to the default container.
            if (container == null && GetCompostionContainerCallback != null)
            {
                container = GetCompostionContainerCallback(part);
                if (container == null)
                {
                    throw new InvalidOperationException("RadCompositionInitializer.GetCompostionContainerCallback returned null");
                }
            }
            if (container == null)
            {
                // Rebuilt here after any invalidation, so a new Catalog takes effect on the next
                // call.
                if (defaultContainer == null)
                {
                    defaultContainer = new CompositionContainer(Catalog);
                }
                container = defaultContainer;
            }
            // Wraps the attributed object as a part. SatisfyImportsOnce composes its imports
            // without registering it for recomposition.
            ComposablePart part2 = AttributedModelServices.CreatePart(part);
            container.SatisfyImportsOnce(part2);
        }

        private static void CompositionInvalidated()
        {
            RadCompositionInitializer.defaultContainer = null;
            FormatProviders.DocumentFormatProvidersManager.InvalidateProvidersFromMef();
        }


    }
}
