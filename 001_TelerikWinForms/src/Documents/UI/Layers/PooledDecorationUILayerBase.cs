using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI.Layers
{
    /// <summary>
    /// Represents a decoration UI layer that uses ObjectPool to cache UI elements.
    /// </summary>
    public abstract class PooledDecorationUILayerBase : DecorationUILayerBase
    {
        ObjectPool pool;
        /// <summary>
        /// This holds every element handed out through AddPooledDecorationElement, so that Clear
        /// can return exactly those elements to the pool.
        /// </summary>
        Stack<object> pooledElements;
        /// <summary>
        /// Creates Instance of PooledDecorationUILayerBase.
        /// </summary>
        public PooledDecorationUILayerBase(ObjectPool objPool)
        {
            this.pool = objPool;
            this.pooledElements = new Stack<object>();
        }

        protected abstract void ResetPooledElementProperties(object element);

        /// <summary>
        /// Clears presented UI elements.
        /// </summary>
        protected override void Clear()
        {
            // The base clear runs first to take the elements off the layer; only then are they
            // reset and returned, so a pooled element is never still shown while it is being
            // reused.
            base.Clear();
            while (pooledElements.Count != 0)
            {
                object element = this.pooledElements.Pop();
                // A transform left on an element would carry into its next use from the pool.
                if (element is UIElement)
                {
                    ((UIElement)element).RenderTransform = null;
                }
                this.AddElementToPool(element);
            }
        }

        /// <summary>
        /// Return element back to pool and reset it's properties.
        /// </summary>
        /// <param name="element"> Element to add back to pool.</param>
        protected void AddElementToPool(object element)
        {
            // Properties are reset before release, so every object taken from the general pool
            // starts without data from an earlier use.
            this.ResetPooledElementProperties(element);
            pool.ReleaseObject(element, ObjectPool.PoolId.GeneralPool);
        }

        /// <summary>
        /// Gets generic element from ObjectPool(if there is free element in pool) or creates a new one if pool is empty.
        /// </summary>
        /// <typeparam name="T">Type of element that will be returned.</typeparam>
        /// <returns>Element from ObjectPool or new one if there are no free elements.</returns>
        protected T GetElementFromPool<T>() where T : class, new()
        {
            T element = pool.CreateObject<T>(ObjectPool.PoolId.GeneralPool);
            return element;
        }

        /// <summary>
        /// Adds element to the UI tree and to pooledElements stack.
        /// </summary>
        /// <param name="element">UI element to add to tree.</param>
        protected void AddPooledDecorationElement(UIElement element)
        {
            // Elements added to the layer without this method are not tracked, and Clear will not
            // return them to the pool.
            this.pooledElements.Push(element);
            this.AddDecorationElement(element);
        }
    }
}
