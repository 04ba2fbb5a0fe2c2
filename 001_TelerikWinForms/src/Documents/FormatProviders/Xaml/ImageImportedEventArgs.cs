/*
 * Passes an imported image to handlers; only code within the assembly can replace it.
 */
using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Xaml
{
	public class ImageImportedEventArgs : EventArgs
	{
		public ImageInline Image { get; internal set; }

		public ImageImportedEventArgs(ImageInline image)
		{
			this.Image = image;
		}
	}
}
