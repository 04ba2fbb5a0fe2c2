using ImageExportMode = Telerik.WinForms.Documents.FormatProviders.Html.ImageExportMode;
namespace Telerik.WinForms.Documents.FormatProviders.Xaml
{
	using System;

	/// <summary>Represents the settings applied when an export in Xaml format is done. Sets the mode used when exporting Images. Provides events for handling the export of Images and InlineUIContainers.</summary>
	public class XamlExportSettings
	{
		/// <summary>Occurs before an InlineUIContainer is about to be exported in Xaml format and enables the possibility for its custom behavior.</summary>
		public event EventHandler<InlineUIContainerExportingEventArgs> InlineUIContainerExporting;

		public XamlExportSettings()
		{
			// Images are written as raw data unless another mode is chosen.
			this.ImageExportMode = ImageExportMode.RawData;
		}

		/// <summary>
		/// Specifies how the images will be exported.
		/// </summary>
		public ImageExportMode ImageExportMode { get; set; }

		/// <summary>
		/// Handlers may change the export mode or supply XAML; with no handler the defaults in the
		/// arguments stay.
		/// </summary>
		internal void OnInlineUIContainerExporting(InlineUIContainerExportingEventArgs e)
		{
			if (this.InlineUIContainerExporting != null)
			{
				this.InlineUIContainerExporting(this, e);
			}
		}

		/// <summary>
		/// Event that is raised before an image is about to be exported.
		/// </summary>
		public event EventHandler<ImageExportingEventArgs> ImageExporting;

		/// <summary>
		/// With no handler attached nothing is raised and the image is written per ImageExportMode.
		/// </summary>
		internal void OnImageExporting(ImageExportingEventArgs e)
		{
			if (this.ImageExporting != null)
			{
				this.ImageExporting(this, e);
			}
		}
	}
}
