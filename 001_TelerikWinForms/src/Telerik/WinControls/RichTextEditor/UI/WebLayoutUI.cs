/*
 * Adds no members; all of its behavior comes from SectionUIBase.
 */
using Telerik.WinControls.Layouts;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class WebLayoutUI : SectionUIBase
    {

    }
}
