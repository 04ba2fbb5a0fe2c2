/*
 * Keeps one list per cached type of the owner's children and builds those lists on demand.
 * Invalidate marks the cache stale and empties the lists. The next EnsureValid then calls the
 * derived Rebuild once to refill them, so readers call EnsureValid before GetCacheOfType.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Cache
{
    internal abstract class RadChildrenCacheBase<T> where T : class
    {
        #region Fields

        private readonly T owner;
        private readonly Dictionary<Type, List<T>> typeToCache;
        private readonly object syncRoot = new object();
        private bool isValid;

        #endregion

        #region Constructors

        /// <summary>
        /// Init runs here, before any derived constructor body. GetTypesToCache overrides therefore
        /// must not depend on fields a derived constructor sets; the shown overrides return static
        /// sets.
        /// </summary>
        public RadChildrenCacheBase(T owner)
        {
            Guard.ThrowExceptionIfNull(owner, "owner");

            this.owner = owner;
            this.typeToCache = new Dictionary<Type, List<T>>();
            this.Init();
        }

        #endregion

        #region Properties

        protected T Owner
        {
            get
            {
                return this.owner;
            }
        }

        internal object SyncRoot
        {
            get
            {
                return this.syncRoot;
            }
        }

        #endregion

        #region Methods

        protected abstract void Rebuild();

        protected abstract HashSet<Type> GetTypesToCache();

        /// <summary>
        /// The unlocked test skips the lock once the cache is valid. The second test under the lock
        /// keeps two threads from both running Rebuild. isValid is set only after Rebuild returns.
        /// </summary>
        internal void EnsureValid()
        {
            if (!this.isValid)
            {
                lock (this.SyncRoot)
                {
                    if (!this.isValid)
                    {
                        this.Rebuild();
                        this.isValid = true;
                    }
                }
            }
        }

        internal void Invalidate()
        {
            this.isValid = false;
            this.Clear();
        }

        private void Init()
        {
            foreach (Type type in this.GetTypesToCache())
            {
                this.typeToCache.Add(type, new List<T>());
            }
        }

        /// <summary>
        /// Throws KeyNotFoundException for any type that GetTypesToCache did not return when the
        /// dictionary was built.
        /// </summary>
        protected internal List<T> GetCacheOfType(Type type)
        {
            return this.typeToCache[type];
        }

        protected virtual void Clear()
        {
            foreach (var type in this.GetTypesToCache())
            {
                this.GetCacheOfType(type).Clear();
            }
        }
        #endregion
    }
}
