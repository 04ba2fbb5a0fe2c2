using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI.Layers
{
    /// <summary>
    /// Base of the layers that draw decorations (underlines, highlights, borders, brackets ...) over the visible
    /// part of a page: on each viewport update the old elements are cleared and the layer adds new ones to its
    /// canvas.
    /// </summary>
    public abstract class DecorationUILayerBase : IUILayer
    {
        private readonly Canvas container;
        private UILayerUpdateContext currentContext;

        protected DecorationUILayerBase()
        {
            this.container = new Canvas();
            this.container.Tag = this;
        }

        public abstract string Name { get; }

        /// <summary>Whether the layer's elements take mouse input (decorations usually do not).</summary>
        public bool IsHitTestVisible
        {
            get { return this.container.IsHitTestVisible; }
            set { this.container.IsHitTestVisible = value; }
        }

        public virtual bool ShouldUpdateWhenNotInvalidated
        {
            get { return false; }
        }

        public virtual bool ShouldClip
        {
            get { return true; }
        }

        /// <summary>
        /// The document of the presenter the layer was last updated for.
        /// </summary>
        protected RadDocument Document
        {
            get
            {
                return this.currentContext == null || this.currentContext.Presenter == null || this.currentContext.Presenter.Owner == null
                    ? null
                    : this.currentContext.Presenter.Owner.Document;
            }
        }

        public UIElement GetLayerUIElement()
        {
            return this.container;
        }

        public void UpdateViewPort(UILayerUpdateContext context)
        {
            this.currentContext = context;
            this.Clear();
            this.UpdateUIViewPortOverride(context);
        }

        /// <summary>
        /// Adds the decorations of the boxes visible in the context.
        /// </summary>
        public abstract void UpdateUIViewPortOverride(UILayerUpdateContext context);

        public virtual void ArrangeChildren()
        {
        }

        public virtual void ClearChildren()
        {
            this.Clear();
        }

        public virtual void DoOnPresentationChanged()
        {
        }

        /// <summary>
        /// Removes the decoration elements from the layer.
        /// </summary>
        protected virtual void Clear()
        {
            this.container.Children.Clear();
        }

        protected void AddDecorationElement(UIElement element)
        {
            this.container.Children.Add(element);
        }
    }
}
