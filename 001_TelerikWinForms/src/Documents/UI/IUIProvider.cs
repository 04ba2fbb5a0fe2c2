using System.Collections.Generic;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// Gives the UI elements (borders, images, symbols ...) that a layer shows for one layout box.
    /// </summary>
    public interface IUIProvider
    {
        IUILayer ContainingLayer { get; set; }

        RectangleF BoundingRectangle { get; }

        bool IsRemoved { get; }

        bool IsInvalidated { get; }

        IEnumerable<UIElement> GetUIElements(UILayerUpdateContext context);

        void UpdateUI(UILayerUpdateContext context);

        void Arrange(UILayerUpdateContext context);

        void ReleaseElements();
    }
}
