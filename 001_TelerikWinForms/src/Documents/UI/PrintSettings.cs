/*
 * Holds the options for a print request: document name, print mode, scaling, printer choice and
 * page range.
 */
using System;
using System.ComponentModel;

using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.Model;
namespace Telerik.WinForms.Documents.UI
{
	public class PrintSettings
    {
        public string DocumentName { get; set; }

        public PrintMode PrintMode { get; set; }
        
        public PrintScaling PrintScaling { get; set; }

        public bool UseDefaultPrinter { get; set; }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete("HtmlPrintExportSettings are not used in this platform.")]
        [Browsable(false)]
        public HtmlExportSettings HtmlPrintExportSettings { get; set; }

        /// <summary>
        /// Internal, so only code in this assembly can attach the document to be printed.
        /// </summary>
        internal RadDocument Document { get; set; }

        public PageRange PageRange { get; set; }
    }
}
