/*
 * Holds an optional style type and the text content that goes with it.
 */
using System;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Export
{
    internal class ExportStyle
	{
		public ExportStyleTypes? StyleType { get; set; }

		public String Content { get; set; }
    }
}
