/*
 * Builds a file-dialog filter string from document format providers. The list overload sorts
 * providers by their first extension and, if a comma- or semicolon-separated extension list is
 * given, keeps only matching providers. It then keeps importers or exporters depending on
 * isImport, joins each provider's own entry with "|", and can append an all-files entry.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders;

namespace Telerik.WinForms.Documents.Utils
{
    internal static class FormatProviderToFilterConverter
    {
        public static string GetFilter(
            IEnumerable<IDocumentFormatProvider> formatProviders,
            bool isImport, 
            bool addAllFiles,
            string filter)
        {
            formatProviders = formatProviders.OrderBy(fp => fp.SupportedExtensions.FirstOrDefault());

            if (!string.IsNullOrEmpty(filter))
            {
                // Extensions are compared without surrounding dots and in lower case, so a filter
                // "Docx,.rtf" becomes "docx" and "rtf" and matches a provider listing ".DOCX".
                string[] extensions = filter.Split(',', ';').Select(e => e.Trim('.').ToLower()).ToArray();
                formatProviders = formatProviders.Where(fp => fp.SupportedExtensions.Any(ext => extensions.Contains(ext.Trim('.').ToLower())));
            }

            if (isImport)
            {
                formatProviders = formatProviders.Where(fp => fp.CanImport);
            }
            else
            {
                formatProviders = formatProviders.Where(fp => fp.CanExport);
            }
            // The provider query is composed lazily and enumerated only here.
            string formatFilter = string.Join("|", formatProviders.Select(fp => FormatProviderToFilterConverter.GetFilter(fp)).ToArray());
            
            return formatFilter + 
                (addAllFiles ? "|All Files|*.*" : "");
        }

        /// <summary>
        /// Gives one description|pattern pair; description "Word Documents" with ".docx" and ".doc"
        /// yields "Word Documents (*.docx, *.doc)|*.docx;*.doc".
        /// </summary>
        public static string GetFilter(IDocumentFormatProvider formatProvider)
        {
            return formatProvider.FilesDescription + " (" + string.Join(", ", formatProvider.SupportedExtensions.Select(ext => "*" + ext).ToArray()) + ")|" +
                   string.Join(";", formatProvider.SupportedExtensions.Select(ext => "*" + ext).ToArray());
        }
    }
}
