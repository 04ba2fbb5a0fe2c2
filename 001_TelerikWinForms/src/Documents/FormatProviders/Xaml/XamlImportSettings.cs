using System;

namespace Telerik.WinForms.Documents.FormatProviders.Xaml
{
	/// <summary>
	/// Represents import settings when format into Xaml.
	/// </summary>
	public class XamlImportSettings
	{
		public event EventHandler<InlineUIContainerImportedEventArgs> InlineUIContainerImported;

		/// <summary>
		/// Handlers may replace the container or mark it to be skipped; with no handler it is
		/// imported as is.
		/// </summary>
		internal void OnInlineUIContainerImported(InlineUIContainerImportedEventArgs e)
		{
			if (this.InlineUIContainerImported != null)
			{
				this.InlineUIContainerImported(this, e);
			}
		}

		/// <summary>
		/// Event fired when an image is about to be imported into a <see cref="RadDocument"/> instance.
		/// </summary>
		public event EventHandler<ImageImportedEventArgs> ImageImported;

		/// <summary>
		/// A handler can inspect the image once it has been read; with no handler nothing happens.
		/// </summary>
		internal void OnImageImported(ImageImportedEventArgs e)
		{
			if (this.ImageImported != null)
			{
				this.ImageImported(this, e);
			}
		}
	}
}
