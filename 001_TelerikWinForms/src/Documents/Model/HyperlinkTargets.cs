/*
 * Where a hyperlink opens; HyperlinkField stores Self as "_self" and reads any other target back
 * as Blank.
 */
namespace Telerik.WinForms.Documents.Model
{
    public enum HyperlinkTargets
    {
        Blank,
        Self,
    }
}
