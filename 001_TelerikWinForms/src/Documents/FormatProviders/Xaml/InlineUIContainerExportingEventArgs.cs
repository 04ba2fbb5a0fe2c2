using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders
{
	/// <summary>
	/// How the XAML exporter writes an InlineUIContainer: through the XAML serializer, as the XAML a handler
	/// supplies, or not at all.
	/// </summary>
	public enum InlineUIContainerExportMode
	{
		UseSerializer,
		UseXamlContent,
		None,
	}

	public class InlineUIContainerExportingEventArgs : EventArgs
	{
		public InlineUIContainer InlineUIContainer { get; private set; }

		public InlineUIContainerExportMode ExportMode { get; set; }

		/// <summary>
		/// Only the exporter can read the XAML a handler supplies.
		/// </summary>
		public string XamlContent { internal get; set; }

		public InlineUIContainerExportingEventArgs(InlineUIContainer inlineUIContainer)
		{
			this.InlineUIContainer = inlineUIContainer;
			// By default the container is written through the serializer unless a handler changes
			// the mode.
			this.ExportMode = InlineUIContainerExportMode.UseSerializer;
		}

		/// <summary>
		/// For the HTML exporter: the comment that marks the container and the HTML written for it, which a
		/// handler fills in.
		/// </summary>
		public InlineUIContainerExportingEventArgs(InlineUIContainer inlineUIContainer, string commentContent, string htmlContent)
			: this(inlineUIContainer)
		{
			this.CommentContent = commentContent;
			this.HtmlContent = htmlContent;
		}

		public string CommentContent { get; set; }

		public string HtmlContent { get; set; }

		/// <summary>
		/// Set by a handler to leave the container out of the HTML.
		/// </summary>
		public bool SkipFromExport { get; set; }
	}
}
