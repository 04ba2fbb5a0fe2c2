/*
 * Ordered collection of UI layers that can also be looked up by name. A linked list keeps the
 * first-to-last order and a dictionary keyed by Name gives direct lookup. Every add calls
 * AddToDictionary before touching the list, so a duplicate name throws and leaves the list
 * unchanged. Removal updates both structures. Enumeration and CopyTo follow list order.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Utils;
namespace Telerik.WinForms.Documents.UI.Layers
{
    public class UILayerStack : ICollection<IUILayer>
    {
        /// <summary>
        /// Name index. Names must be unique across the stack.
        /// </summary>
        private Dictionary<string, IUILayer> nameToLayer;
        /// <summary>
        /// Holds the layer order that enumeration returns.
        /// </summary>
        private LinkedList<IUILayer> uiLayerList;
        public int Count
        {
            get 
            {
                return this.uiLayerList.Count;
            }
        }
        public bool IsReadOnly
        {
            get 
            { 
                // Reports the linked list's read-only flag, which is false.
                return ((ICollection<IUILayer>)this.uiLayerList).IsReadOnly;
            }
        }
        public UILayerStack()
        {
            this.nameToLayer = new Dictionary<string, IUILayer>();
            this.uiLayerList = new LinkedList<IUILayer>();
        }
        /// <summary>
        /// Throws InvalidOperationException for a name already present. Callers run this before
        /// inserting into the list.
        /// </summary>
        private void AddToDictionary(IUILayer layer)
        {
            if (this.nameToLayer.ContainsKey(layer.Name))
            {
                throw new InvalidOperationException("UILayer with name " + layer.Name + " already exists.");
            }
            this.nameToLayer.Add(layer.Name, layer);
        }
        private void RemoveFromDictionary(IUILayer layer)
        {
            this.nameToLayer.Remove(layer.Name);
        }
        /// <summary>
        /// Linear walk of the list rather than a dictionary lookup, because list insertion needs
        /// the node. Returns null when no layer has that name.
        /// </summary>
        private LinkedListNode<IUILayer> GetNodeByName(string layerName)
        {
            LinkedListNode<IUILayer> node = this.uiLayerList.First;
            while (node != null &&
                node.Value.Name != layerName)
            {
                node = node.Next;
            }
            return node;
        }
        /// <summary>
        /// Returns null for an unknown name. A null or empty name throws.
        /// </summary>
        public IUILayer GetLayerByName(string layerName)
        {
            Guard.ThrowExceptionIfNullOrEmpty(layerName, "layerName");
            IUILayer layer = null;
            if (this.nameToLayer.TryGetValue(layerName, out layer))
            {
                return layer;
            }
            return null;
        }
        #region ICollection<IUILayer> implementation
        /// <summary>
        /// Reached only through the ICollection interface, and appends like AddLast.
        /// </summary>
        void ICollection<IUILayer>.Add(IUILayer layer)
        {
            Guard.ThrowExceptionIfNull(layer, "layer");
            this.AddToDictionary(layer);
            this.uiLayerList.AddLast(layer);
        }
        /// <summary>
        /// Returns false and adds nothing when the anchor name is missing. The duplicate-name check
        /// runs only when the anchor is found.
        /// </summary>
        public bool AddBefore(string presentedLayerName, IUILayer layer)
        {
            Guard.ThrowExceptionIfNullOrEmpty(presentedLayerName, "presentedLayerName");
            Guard.ThrowExceptionIfNull(layer, "layer");
            LinkedListNode<IUILayer> node = this.GetNodeByName(presentedLayerName);
            if (node != null)
            {
                this.AddToDictionary(layer);
                this.uiLayerList.AddBefore(node, layer);
                return true;
            }
            return false;
        }
        /// <summary>
        /// Same rules as AddBefore, but inserts after the anchor.
        /// </summary>
        public bool AddAfter(string presentedLayerName, IUILayer layer)
        {
            Guard.ThrowExceptionIfNullOrEmpty(presentedLayerName, "presentedLayerName");
            Guard.ThrowExceptionIfNull(layer, "layer");
            LinkedListNode<IUILayer> node = this.GetNodeByName(presentedLayerName);
            if (node != null)
            {
                this.AddToDictionary(layer);
                this.uiLayerList.AddAfter(node, layer);
                return true;
            }
            return false;
        }
        public void AddFirst(IUILayer layer)
        {
            Guard.ThrowExceptionIfNull(layer, "layer");
            this.AddToDictionary(layer);
            this.uiLayerList.AddFirst(layer);
        }
        public void AddLast(IUILayer layer)
        {
            Guard.ThrowExceptionIfNull(layer, "layer");
            this.AddToDictionary(layer);
            this.uiLayerList.AddLast(layer);
        }
        /// <summary>
        /// Matches by name, so a different instance with the same name counts as contained.
        /// </summary>
        public bool Contains(IUILayer layer)
        {
            Guard.ThrowExceptionIfNull(layer, "layer");
            return this.Contains(layer.Name);
        }
        public bool Contains(string layerName)
        {
            Guard.ThrowExceptionIfNullOrEmpty(layerName, "layerName");
            return this.nameToLayer.ContainsKey(layerName);
        }
        /// <summary>
        /// Returns the list's result; the dictionary entry is removed by name in either case.
        /// </summary>
        public bool Remove(IUILayer layer)
        {
            Guard.ThrowExceptionIfNull(layer, "layer");
            this.RemoveFromDictionary(layer);
            return this.uiLayerList.Remove(layer);
        }
        /// <summary>
        /// Returns false for an unknown name. Otherwise removes the stored instance, not just any
        /// layer with that name.
        /// </summary>
        public bool Remove(string layerName)
        {
            Guard.ThrowExceptionIfNullOrEmpty(layerName, "layerName");
            IUILayer layer = null;
            if (this.nameToLayer.TryGetValue(layerName, out layer))
            {
                return this.Remove(layer);
            }
            return false;
        }
        public void CopyTo(IUILayer[] array, int arrayIndex)
        {
            this.uiLayerList.CopyTo(array, arrayIndex);
        }
        /// <summary>
        /// Clears both structures together so they stay in step.
        /// </summary>
        public void Clear()
        {
            this.nameToLayer.Clear();
            this.uiLayerList.Clear();
        }
        #endregion
        #region IEnumerable<IUILayer> implementation
        public IEnumerator<IUILayer> GetEnumerator()
        {
            return this.uiLayerList.GetEnumerator();
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.uiLayerList.GetEnumerator();
        }
        #endregion
    }
}
