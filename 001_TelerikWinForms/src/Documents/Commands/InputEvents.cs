namespace Telerik.WinForms.Documents.Commands
{
    /// <summary>
    /// The text input event an IME insert comes from: the preview, the composition update, or the final text.
    /// </summary>
    internal enum InputEvents
    {
        OnPreviewTextInput,
        OnTextInputUpdate,
        OnTextInput,
    }
}
