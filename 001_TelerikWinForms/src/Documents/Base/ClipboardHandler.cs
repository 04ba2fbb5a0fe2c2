/*
 * Pairs a clipboard data format with the provider that imports it and an optional filter applied
 * to the clipboard string first.
 */
using System;
using Telerik.WinForms.Documents.FormatProviders;

namespace Telerik.WinForms.Documents.Base
{
    public class ClipboardHandler
    {
        public IDocumentFormatProvider DocumentFormatProvider { get; set; }

        public string ClipboardDataFormat { get; set; }

        public Func<string, string> ClipboardStringFilter { get; set; }
    }
}
