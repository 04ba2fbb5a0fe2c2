/*
 * Declares a table border element that adds nothing to TableBorderUIElement and inherits all of
 * its behavior.
 */
namespace Telerik.WinControls.RichTextEditor.UI
{
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders;

    public class SentinelTableBorderUIElement : TableBorderUIElement
    {
    }
}
