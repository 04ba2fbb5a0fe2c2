namespace Telerik.WinForms.Documents
{
    /// <summary>Handles a key pressed in the editor before the editor acts on it.</summary>
    public delegate void PreviewEditorKeyEventHandler(object sender, PreviewEditorKeyEventArgs e);
}
