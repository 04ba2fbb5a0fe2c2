/*
 * Holds a named layer of UI elements on a transparent Canvas and keeps them aligned with the
 * layout boxes they belong to. UpdateViewPort records the update context and, unless the viewport
 * is infinite, runs the overridable UpdateViewPortOverride, where subclasses add elements through
 * AddChild. ArrangeChildren then moves each child to its layout box's position relative to the
 * recorded view offset, so it depends on UpdateViewPort having run first. ClearChildren lets a
 * subclass react before the children are removed.
 */
namespace Telerik.WinForms.Documents.UI.Layers
{
    using System;
    using Telerik.WinControls.RichTextEditor.UI;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.UI.UIProviders;

    public class UIElementsLayer : IUILayer
    {
        #region Fields

        public Canvas container;
        private bool shouldUpdateWhenNotInvalidated;
        private UILayerUpdateContext currentUpdateContext;
        private bool shouldClip;
        #endregion

        #region Properties
        public virtual string Name { get; private set; }

        public bool IsHitTestVisible
        {
            get
            {
                return this.container.IsHitTestVisible; ;
            }
            set
            {
                this.container.IsHitTestVisible = value;
            }
        }

        public virtual bool ShouldClip
        {
            get
            {
                return this.shouldClip;
            }
            internal set
            {
                this.shouldClip = value;
            }
        }

        public virtual bool ShouldUpdateWhenNotInvalidated
        {
            get
            {
                return this.shouldUpdateWhenNotInvalidated;
            }
        }

        public UILayerUpdateContext CurrentUpdateContext
        {
            get
            {
                return this.currentUpdateContext;
            }
            private set
            {
                this.currentUpdateContext = value;
            }
        }
        #endregion

        #region Constructors

        public UIElementsLayer(string name) : this(name, false)
        {
        }

        public UIElementsLayer(string name, bool shouldUpdateWhenNotInvalidated)
        {
            this.Name = name;
            this.shouldUpdateWhenNotInvalidated = shouldUpdateWhenNotInvalidated;
            // The canvas carries the layer in its Tag and the layer's name as its automation id,
            // so the canvas can be traced back to its layer.
            this.container = new Canvas();
            this.container.Background = new System.Drawing.SolidBrush(Colors.Transparent);
            this.container.Tag = this;
            AutomationProperties.SetAutomationId(this.container, this.Name);
        }

        #endregion

        #region Methods
        
        public void AddChild(UIElement uiElement)
        {
            this.container.Children.Add(uiElement);
        }

        public virtual void UpdateViewPortOverride(UILayerUpdateContext context)
        {
        }

        public void UpdateViewPort(UILayerUpdateContext context)
        {
            this.CurrentUpdateContext = context;
            // The context is stored before this check, so CurrentUpdateContext changes even when
            // an infinite width or height skips the override.
            if (Double.IsInfinity(this.CurrentUpdateContext.ViewPort.Width) || Double.IsInfinity(this.CurrentUpdateContext.ViewPort.Height))
            {
                return;
            }
            this.UpdateViewPortOverride(context);
        }

        public void ClearChildren()
        {
            // The override runs while the children are still present.
            this.ClearLayerOverride();
            this.container.Children.Clear();
        }

        protected virtual void ClearLayerOverride()
        {
        }

        public void ArrangeChildren()
        {
            foreach (var item in this.container.Children)
            {
                // Every child must be a FrameworkElement; children with no associated layout box
                // keep their current position.
                FrameworkElement uiElement = (FrameworkElement)item;
                LayoutBox layoutBox = uiElement.GetAssociatedLayoutBox();
                if (layoutBox != null)
                {
                    // Converts a layout position to a canvas position: a box at top 500 with a
                    // view offset Y of 450 lands at 50.
                    var rect = UIHelper.GetUIElementRectangle(layoutBox);
                    var viewOffset = this.currentUpdateContext.ViewOffset;
                    Canvas.SetTop(uiElement, rect.Top - viewOffset.Y);
                    Canvas.SetLeft(uiElement, rect.Left - viewOffset.X);
                }
            }
        }

        public UIElement GetLayerUIElement()
        {
            return this.container;
        }

        public virtual void DoOnPresentationChanged()
        {
        }
        #endregion
    }
}
