/*
 * Ways a floating object sits relative to text: square, top and bottom, behind, or in front.
 */
namespace Telerik.WinForms.Documents.Model {
    public enum WrappingStyle {
        Square,
        TopAndBottom,
        BehindText,
        InFrontOfText
    }
}
