/*
 * Base cache for document elements that records which of the owner's children are annotation
 * markers, and leaves filling that list to a derived Rebuild.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Cache
{
    internal abstract class DocumentElementChildrenCacheBase : RadChildrenCacheBase<DocumentElement>
    {
        #region Static members
        protected static readonly HashSet<Type> TypesToCache = new HashSet<Type> 
        { 
            typeof(AnnotationMarkerBase),
        };
        #endregion

        public DocumentElementChildrenCacheBase(DocumentElement owner) :
            base(owner)
        {
        }

        protected override HashSet<Type> GetTypesToCache()
        {
            return TypesToCache;
        }

        /// <summary>
        /// This is a lazy iterator, so EnsureValid runs on first enumeration rather than at call
        /// time. It reads the single AnnotationMarkerBase list and yields only entries castable to
        /// T, so asking for a subtype filters that shared list.
        /// </summary>
        public IEnumerable<T> GetAnnotationMarkersOfType<T>() where T : AnnotationMarkerBase
        {
            this.EnsureValid();

            List<DocumentElement> cacheOfType = this.GetCacheOfType(typeof(AnnotationMarkerBase));

            foreach (DocumentElement item in cacheOfType)
            {
                T markerOfType = item as T;
                if (markerOfType != null)
                {
                    yield return markerOfType;
                }
            }
        }
    }
}
