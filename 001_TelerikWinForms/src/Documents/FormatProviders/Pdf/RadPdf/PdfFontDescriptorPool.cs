/*
 * Loads every font descriptor from an embedded text resource once, when the type is first used,
 * and serves lookups by exact family name.
 */
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using Telerik.WinControls.UI;

namespace Telerik.WinForms.Documents.FormatProviders.Pdf.RadPdf
{
    class PdfFontDescriptorPool
    {
        const string DefaultFontName = "Verdana";

        static readonly Dictionary<string, FontDescriptor> fonts;

        public static FontDescriptor GetFontDescriptor(string fontFamily)
        {
            FontDescriptor result;
            // Names match case-sensitively; an unknown family gets the Verdana entry, and if the
            // resource lacks it the indexer throws.
            if (!fonts.TryGetValue(fontFamily, out result))
            {
                result = fonts[DefaultFontName];
            }
            return result;
        }

        static PdfFontDescriptorPool()
        {
            fonts = new Dictionary<string, FontDescriptor>();
            using (Stream stream = typeof(PdfFontDescriptorPool).Assembly.GetManifestResourceStream(RadRichTextEditor.DEFAULT_NAMESPACE + ".Documents.WPF.Flow.FormatProviders.Pdf.FontData.txt"))
            using (StreamReader reader = new StreamReader(stream))
            {
                while (!reader.EndOfStream)
                {
                    FontDescriptor fd = FontDescriptor.Deserialize(reader);
                    // A later record with the same name replaces an earlier one.
                    fonts[fd.Name] = fd;
                }
            }
        }
    }
}
