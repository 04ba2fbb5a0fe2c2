namespace Telerik.WinControls.RichTextEditor.UI
{
    public class ToolTipService
    {
        internal static string GetToolTip(RadObject uiElement)
        {
            FrameworkElement element = uiElement as FrameworkElement;

            if (element != null)
            {
                return element.ToolTipText;
            }

            return string.Empty;
        }

        internal static void SetToolTip(RadObject uiElement, string text)
        {
            FrameworkElement element = uiElement as FrameworkElement;

            if (element == null)
                return;

            element.ToolTipText = text;

            //This is a hack fix for the source app. In many places it sets tooltip (security buttons, breakers and fuses)
            //but uses shapes like path or polyline to draw a buton whech do not have any actuall size receval a region witht the size of the 
            Path p = uiElement as Path;

            if (p != null)
            {
                RectangleGeometry rect = p.Data as RectangleGeometry;

                if(rect != null)
                {
                    Canvas.SetLeft(element, rect.Rect.X);
                    Canvas.SetTop(element, rect.Rect.Y);
                    p.ShouldHandleMouseInput = true;
                }

            }

        }
    }
}
