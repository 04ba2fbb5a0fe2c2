/*
 * Returns the element's Parent when it is a UIElement, otherwise null.
 */
using Telerik.WinControls.UI;

namespace Telerik.WinControls.RichTextEditor.UI
{
	internal class VisualTreeHelper
	{
		internal static UIElement GetParent(UIElement uiElement)
		{
            return uiElement.Parent as UIElement;
        }
	}
}
