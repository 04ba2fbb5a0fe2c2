/*
 * Hands an imported InlineUIContainer to handlers, which may replace it or set SkipFromImport,
 * which starts as false.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Xaml
{
	using System;
	using Telerik.WinForms.Documents.Model;

	public class InlineUIContainerImportedEventArgs : EventArgs
	{
		public InlineUIContainer InlineUIContainer { get; set; }

		public bool SkipFromImport { get; set; }

		public InlineUIContainerImportedEventArgs(InlineUIContainer inlineUiContainer)
		{
			this.InlineUIContainer = inlineUiContainer;
		}
	}
}
