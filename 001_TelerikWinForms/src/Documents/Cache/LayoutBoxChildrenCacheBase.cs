/*
 * Base cache for layout boxes whose derived classes read cached children by layout box type.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Cache
{
    internal abstract class LayoutBoxChildrenCacheBase : RadChildrenCacheBase<LayoutBox>
    {
        public LayoutBoxChildrenCacheBase(LayoutBox owner)
            : base(owner)
        {
        }

        /// <summary>
        /// The lookup key is exactly typeof(T), so T must be one of the GetTypesToCache types or
        /// the dictionary lookup throws. Being lazy, the iterator runs EnsureValid on first
        /// enumeration.
        /// </summary>
        protected virtual IEnumerable<T> GetLayoutBoxOfType<T>() where T : LayoutBox
        {
            this.EnsureValid();

            Type type = typeof(T);
            List<LayoutBox> cacheOfType = this.GetCacheOfType(type);

            foreach (LayoutBox item in cacheOfType)
            {
                T layoutWithType = item as T;
                if (layoutWithType != null)
                {
                    yield return layoutWithType;
                }
            }
        }
    }
}
