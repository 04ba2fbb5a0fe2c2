using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders
{
	public class ImageExportingEventArgs : EventArgs
	{
		public ImageInline Image { get; private set; }

		/// <summary>
		/// Only the exporter can read the XAML a handler supplies for the image.
		/// </summary>
		public string XamlContent { internal get; set; }

		/// <summary>
		/// The src, alt and title the HTML exporter writes for the image; a handler may change them.
		/// </summary>
		public string Src { get; set; }

		public string Alt { get; set; }

		public string Title { get; set; }

		public ImageExportingEventArgs(ImageInline image)
		{
			this.Image = image;
		}
	}
}
