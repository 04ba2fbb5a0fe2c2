/*
 * Sides of a floating object around which text may wrap.
 */
namespace Telerik.WinForms.Documents.Model {
    public enum TextWrap {
        BothSides,
        LeftOnly,
        RightOnly
    }
}
