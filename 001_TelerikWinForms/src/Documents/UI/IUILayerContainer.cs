using Telerik.WinForms.Documents.UI.Layers;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// A presenter that shows its pages through a stack of UI layers.
    /// </summary>
    public interface IUILayerContainer
    {
        IDocumentEditorPresenterContainer Owner { get; }

        UILayerStack UILayers { get; }

        bool IsLayerSupported(IUILayer layer);
    }
}
