/*
 * Recycles objects through six pools chosen by PoolId, so callers can reuse instances instead of
 * constructing new ones. The general pool keeps a separate stack per runtime type, while each
 * other pool holds a single stack shared by whatever is released into it. CreateObject pops a
 * pooled instance or builds a new one, and ReleaseObject pushes an instance back unless it carries
 * a tooltip. Each pool has its own lock object, so work on different pools does not contend.
 */
using System;
using System.Collections.Generic;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI
{
    public class ObjectPool
    {
        public enum PoolId
        {
            GeneralPool = 0,
            TextBlockPool,
            RunPool,
            SpaceRunPool,
            RunEntriesPool,
            TranslationRunEntriesPool
        }

        private readonly PoolItem generalPool = new PoolItem();
        private readonly PoolItemSingleType textBoxPool = new PoolItemSingleType();
        private readonly PoolItemSingleType runPool = new PoolItemSingleType();
        /// <summary>
        /// Single-type pools return the same stack for any type, so a given PoolId should only ever
        /// receive one object type, otherwise the cast in CreateObject fails.
        /// </summary>
        private readonly PoolItemSingleType spaceRunPool = new PoolItemSingleType();
        private readonly PoolItemSingleType runEntriesPool = new PoolItemSingleType();
        private readonly PoolItemSingleType translationRunEntriesPool = new PoolItemSingleType();

        class PoolItem : PoolItemBase
        {
            private readonly Dictionary<Type, Stack<object>> typeToPool = new Dictionary<Type, Stack<object>>();

            public override Stack<object> GetAvailableElements<T>()
            {
                Type type = typeof(T);
                return this.GetAvailableElements(type);
            }

            public override Stack<object> GetAvailableElements(Type elementType)
            {
                Stack<object> elements = null;
                if (typeToPool.TryGetValue(elementType, out elements))
                {
                    return elements;
                }

                // No stack exists for a type until an object of that type is first released.
                return null;
            }

            public override Stack<object> CreatePool(Type elementType)
            {
                Stack<object> elements = new Stack<object>();
                this.typeToPool[elementType] = elements;

                return elements;
            }

            public override void Clear()
            {
                if (this.typeToPool != null)
                {
                    this.typeToPool.Clear();
                }
            }
        }

        class PoolItemSingleType : PoolItemBase
        {
            Stack<object> pool;

            public override Stack<object> GetAvailableElements<T>()
            {
                return this.pool;
            }

            public override Stack<object> GetAvailableElements(Type elementType)
            {
                return this.pool;
            }

            /// <summary>
            /// Replaces any existing stack; ReleaseObject only calls this when no stack exists yet.
            /// </summary>
            public override Stack<object> CreatePool(Type elementType)
            {
                this.pool = new Stack<object>();
                return this.pool;
            }

            public override void Clear()
            {
                if (this.pool != null)
                {
                    this.pool.Clear();
                }
            }
        }

        public ObjectPool()
        {
        }

        /// <summary>
        /// Instances popped from a pool are returned as they were released, with no reset; only
        /// newly constructed ones go through the setup below.
        /// </summary>
        public T CreateObject<T>(PoolId poolID = PoolId.GeneralPool) where T : new()
        {
            PoolItemBase specific = this.GetSpecificPoolItem(poolID);
            lock (specific.LockObject)
            {
                Stack<object> elements = specific.GetAvailableElements<T>();
                if (elements != null && elements.Count > 0)
                {
                    return (T)elements.Pop();
                }
                else
                {
                    Type type = typeof(T);
                    // Requires a public parameterless constructor, which the new() constraint
                    // guarantees.
                    T retVal = (T)Activator.CreateInstance(type);

                    TextBlock tb = retVal as TextBlock;
                    if (tb != null)
                    {
                        // A newly built TextBlock has its Style cleared.
                        tb.Style = null;
                    }

                    return retVal;
                }
            }
        }

        PoolItemBase GetSpecificPoolItem(PoolId poolID)
        {
            // Any PoolId not matched below falls back to the general pool.
            PoolItemBase specific = this.generalPool;
            switch (poolID)
            {
                case PoolId.GeneralPool:
                    specific = this.generalPool;
                    break;
                case PoolId.TextBlockPool:
                    specific = this.textBoxPool;                    
                    break;
                case PoolId.RunPool:
                    specific = this.runPool;
                    break;
                case PoolId.RunEntriesPool:
                    specific = this.runEntriesPool;
                    break;
                case PoolId.TranslationRunEntriesPool:
                    specific = this.translationRunEntriesPool;
                    break;
                case PoolId.SpaceRunPool:
                    specific = this.spaceRunPool;
                    break;
            }

            return specific;
        }

        private bool CanBeRecycled(object obj)
        {
            RadObject radObj = obj as RadObject;
            if (radObj != null)
            {
                // Objects with a tooltip attached are not pooled, so reuse never carries a stale
                // tooltip into a new use.
                return ToolTipService.GetToolTip(radObj) == null;
            }

            return true;
        }

        public void ReleaseObject(object obj, PoolId poolID = PoolId.GeneralPool)
        {
            PoolItemBase specific = this.GetSpecificPoolItem(poolID);
            lock (specific.LockObject)
            {
                // The pool is keyed by the runtime type, so a derived instance goes to its own
                // stack in the general pool, not to the stack of the type it was created as.
                Type objectType = obj.GetType();
                Stack<object> availableElements = specific.GetAvailableElements(objectType);
                if (availableElements == null)
                {
                    // The stack is created even if the object is then rejected, so an empty stack
                    // may exist for that type.
                    availableElements = specific.CreatePool(objectType);
                }

                if (this.CanBeRecycled(obj))
                {
                    availableElements.Push(obj);
                }                
            }
        }

        public void ClearPool(PoolId poolId)
        {
            PoolItemBase poolItem = this.GetSpecificPoolItem(poolId);
            // Clearing discards pooled instances; later CreateObject calls construct new ones.
            poolItem.Clear();
        }


        
        abstract class PoolItemBase
        {
            private readonly object lockObject = new object();
            public abstract Stack<object> GetAvailableElements<T>();
            public abstract Stack<object> GetAvailableElements(Type elementType);
            public abstract Stack<object> CreatePool(Type elementType);
            public abstract void Clear();
            public object LockObject
            {
                get
                {
                    return this.lockObject;
                }
            }
        }
    }
}
