/*
 * List item whose check box is a toggle button showing only an image. The image comes from the
 * bound BorderTypePredefinedSettings.
 */
using Telerik.WinControls.UI;
using Telerik.WinForms.Controls;
using System.Windows.Forms;
using Telerik.WinControls;
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.StyleFormattingProperties
{
	public class ToggleButtonCheckedListVisualItem : RadCheckedListVisualItem
	{
		protected override RadToggleButtonElement CreateCheckBoxElement()
		{
			RadToggleButtonElement checkBox = new RadToggleButtonElement();
			checkBox.DisplayStyle = DisplayStyle.Image;
			// Three-pixel padding on every side of the image.
			checkBox.Padding = new Padding(3);
			return checkBox;
		}

		public override void Attach(RadListDataItem data, object context)
		{
			base.Attach(data, context);
			BorderTypePredefinedSettings predefinedSettings = data.DataBoundItem as BorderTypePredefinedSettings;
			if (predefinedSettings != null)
			{
				// For any other bound item type the toggle keeps whatever image it already has.
				this.CheckBox.Image = predefinedSettings.BitmapImage;
			}
		}
	}
}
