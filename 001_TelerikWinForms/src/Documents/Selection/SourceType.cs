/*
 * Input device behind a selection action: mouse or touch.
 */
namespace Telerik.WinForms.Documents.Selection
{
    public enum SourceType
    {
        Mouse,
        Touch
    }
}
