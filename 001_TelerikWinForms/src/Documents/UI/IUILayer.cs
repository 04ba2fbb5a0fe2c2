using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// One layer of a page's view (text, selection, comments, borders ...), drawn over the layers below it.
    /// </summary>
    public interface IUILayer
    {
        string Name { get; }

        bool ShouldUpdateWhenNotInvalidated { get; }

        bool ShouldClip { get; }

        UIElement GetLayerUIElement();

        void UpdateViewPort(UILayerUpdateContext context);

        void ArrangeChildren();

        void ClearChildren();

        void DoOnPresentationChanged();
    }
}
