using System;
using System.Windows.Forms;

namespace Telerik.WinControls.RichTextEditor.UI
{
	[Flags]
	public enum ModifierKeys
	{
		None = 0,
		Alt = 1,
		Control = 2,
		Shift = 4,
		Windows = 8
	}

	/// <summary>
	/// The state of the keyboard, read from WinForms.
	/// </summary>
	public static class Keyboard
	{
		/// <summary>
		/// The modifier keys held down now.
		/// </summary>
		public static ModifierKeys Modifiers
		{
			get
			{
				Keys keys = Control.ModifierKeys;
				ModifierKeys modifiers = ModifierKeys.None;
				if ((keys & Keys.Alt) == Keys.Alt)
				{
					modifiers |= ModifierKeys.Alt;
				}

				if ((keys & Keys.Control) == Keys.Control)
				{
					modifiers |= ModifierKeys.Control;
				}

				if ((keys & Keys.Shift) == Keys.Shift)
				{
					modifiers |= ModifierKeys.Shift;
				}

				return modifiers;
			}
		}
	}
}
