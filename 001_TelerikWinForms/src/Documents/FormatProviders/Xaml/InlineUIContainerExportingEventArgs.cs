using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders
{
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
	}
}
