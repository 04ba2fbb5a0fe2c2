/*
 * Lets a UI layer show the element hosted by one UIElementLayoutBox. GetUIElements yields that
 * element, and Arrange places it at the box's control bounding rectangle minus the view scroll
 * offset. BoundingRectangle and IsRemoved are read from the box, IsInvalidated is always false,
 * and UpdateUI and ReleaseElements do nothing.
 */
using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI.UIProviders
{
    public class UIContainerUIProvider : IUIProvider
    {
        public IUILayer ContainingLayer { get; set; }

        public RectangleF BoundingRectangle
        {
            get
            {
                return this.UIElementBox.ControlBoundingRectangle;
            }
        }

        public bool IsRemoved
        {
            get
            {
                return UIElementBox.IsRemoved;
            }
        }

        public bool IsInvalidated
        {
            get
            {
                return false;
            }
        }


        public UIElementLayoutBox UIElementBox
        {
            get;
            private set;
        }

        /// <summary>
        /// Calls GetUIElement on the box at each read; nothing is cached here.
        /// </summary>
        public UIElement UIElement
        {
            get
            {
                return UIElementBox.GetUIElement();
            }
        }

        
        public UIContainerUIProvider(UIElementLayoutBox elementBox)
        {
            this.UIElementBox = elementBox;
        }

        public IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context)
        {
            yield return UIElementBox.GetUIElement();
        }

        public void Arrange(UILayerUpdateContext uILayerUpdateContext)
        {
            // Example: box left 50 and top 200 with ViewOffset (0, 120) place the element at (50,
            // 80).
            Canvas.SetLeft(UIElement, UIElementBox.ControlBoundingRectangle.Left - uILayerUpdateContext.ViewOffset.X);
            Canvas.SetTop(UIElement, UIElementBox.ControlBoundingRectangle.Top - uILayerUpdateContext.ViewOffset.Y);
        }

        public void UpdateUI(UILayerUpdateContext uILayerUpdateContext)
        {
        }

        public void ReleaseElements()
        {
        }
    }
}
