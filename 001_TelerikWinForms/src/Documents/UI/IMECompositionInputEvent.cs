using Telerik.WinForms.Documents.Commands;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>The input events of an IME composition by their place in it: the composition starts with the preview input.</summary>
    internal static class IMECompositionInputEvent
    {
        public const InputEvents CompositionStart = InputEvents.OnPreviewTextInput;
    }
}
