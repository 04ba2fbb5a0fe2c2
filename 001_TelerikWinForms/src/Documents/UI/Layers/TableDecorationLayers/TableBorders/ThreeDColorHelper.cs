using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.UI.Layers.TableDecorationLayers.TableBorders
{
    /// <summary>
    /// The two shades of a 3-D (embossed or engraved) border: the light one is half way to white,
    /// the dark one half way to black. Embossed borders paint the light shade first (top and left),
    /// engraved ones the dark shade.
    /// </summary>
    internal static class ThreeDColorHelper
    {
        public static Color GetColor(Color color, bool light)
        {
            return light ? color.BlendWith(Colors.White) : color.BlendWith(Colors.Black);
        }

        public static System.Drawing.SolidBrush GetBrush(Color color, bool light)
        {
            return new System.Drawing.SolidBrush(GetColor(color, light));
        }
    }
}
