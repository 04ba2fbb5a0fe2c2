using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.Rtf
{
	using System;

	/// <summary>
	/// Defines export settings for RTF format.
	/// </summary>
	public class RtfExportSettings
	{
		FieldDisplayMode fieldResultMode;

		/// <summary>
		/// Represents the display mode used for exporting fields result.
		/// </summary>
		public FieldDisplayMode FieldResultMode
		{
			get
			{
				return this.fieldResultMode;
			}

			set
			{
				// Code would export the field instruction instead of its result, so only
				// Result-style modes are accepted.
				if (value == FieldDisplayMode.Code)
				{
					throw new ArgumentException("FieldDisplayMode.Code is not valid value for FieldResultMode", "FieldResultMode");
				}

				this.fieldResultMode = value;
			}
		}

		public bool ExportImagesInCompatibilityMode { get; set; }

		/// <summary>Initializes a new instance of the <see cref="RtfExportSettings" /> class.</summary>
		public RtfExportSettings()
		{
			// Set through the property so the default passes the same check as any later value.
			this.FieldResultMode = FieldDisplayMode.Result;
		}

		public event EventHandler<ImageExportingEventArgs> ImageExporting;

		/// <summary>Raises the <see cref="ImageExporting" /> event.</summary>
		/// <param name="args">The <see cref="ImageExportingEventArgs" /> instance containing the event data.</param>
		protected virtual void OnImageExporting(ImageExportingEventArgs args)
		{
			// With no handler attached, raising the event does nothing.
			if (this.ImageExporting != null)
			{
				this.ImageExporting(this, args);
			}
		}

		/// <summary>
		/// Internal entry point so exporters can raise the event while derived classes may still
		/// override OnImageExporting.
		/// </summary>
		internal void CallOnImageExporting(ImageExportingEventArgs args)
		{
			this.OnImageExporting(args);
		}
	}
}
