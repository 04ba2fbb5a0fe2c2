/*
 * Writes the theme part: a theme root named after the document's theme, holding one themeElements
 * child. That child contains the color scheme and font scheme, built from the document's theme
 * values, followed by a format scheme copied as text from an embedded resource. The resource text
 * is loaded on first use and cached per instance. Loading locks a static object shared by all
 * instances, so concurrent exporters read the resource one at a time.
 */
using System;
using System.IO;
using System.Reflection;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.FormatProviders.OpenXml.Docx.Export
{
    class DocumentThemeExporter : DocxPartExporterBase
    {
        private readonly RadDocument document;
        /// <summary>
        /// Cached format-scheme text, filled on the first read of FormatScheme.
        /// </summary>
        private string formatScheme;

        public override string PartPath
        {
            get
            {
                return @"word\theme\theme1.xml";
            }
        }

        /// <summary>
        /// Loads lazily. GetFormatScheme never returns an empty string, so each instance loads its
        /// copy once and then reuses it.
        /// </summary>
        public string FormatScheme
        {
            get
            {
                if (string.IsNullOrEmpty(this.formatScheme))
                {
                    this.formatScheme = this.GetFormatScheme();
                }

                return this.formatScheme;
            }
        }

        public DocumentThemeExporter(DocxExporter writer, RadDocument document)
            : base(writer)
        {
            this.document = document;
        }

        public override void Export()
        {
            // themeElements is closed directly after its three children, while theme is closed in
            // the finally.
            Writer.WriteDmlMainStartElement("theme");
            try
            {
                Writer.WriteAttributeString("name", this.document.Theme.Name);

                Writer.WriteDmlMainStartElement("themeElements");
                this.ExportColorScheme();
                this.ExportFontScheme();
                this.ExportFormatScheme();
                Writer.WriteEndElement();
            }
            finally
            {
                Writer.WriteEndElement();
            }
        }

        /// <summary>
        /// Writes the twelve scheme colors in the order clrScheme lists them: dark1, light1, dark2,
        /// light2, the six accents, then hyperlink and followed hyperlink.
        /// </summary>
        private void ExportColorScheme()
        {
            Writer.WriteDmlMainStartElement("clrScheme");

            Writer.WriteAttributeString("name", this.document.Theme.ThemeColors.Name);

            Writer.WriteThemeColorElement("dk1", this.document.Theme.ThemeColors.Dark1);
            Writer.WriteThemeColorElement("lt1", this.document.Theme.ThemeColors.Light1);
            Writer.WriteThemeColorElement("dk2", this.document.Theme.ThemeColors.Dark2);
            Writer.WriteThemeColorElement("lt2", this.document.Theme.ThemeColors.Light2);
            Writer.WriteThemeColorElement("accent1", this.document.Theme.ThemeColors.Accent1);
            Writer.WriteThemeColorElement("accent2", this.document.Theme.ThemeColors.Accent2);
            Writer.WriteThemeColorElement("accent3", this.document.Theme.ThemeColors.Accent3);
            Writer.WriteThemeColorElement("accent4", this.document.Theme.ThemeColors.Accent4);
            Writer.WriteThemeColorElement("accent5", this.document.Theme.ThemeColors.Accent5);
            Writer.WriteThemeColorElement("accent6", this.document.Theme.ThemeColors.Accent6);
            Writer.WriteThemeColorElement("hlink", this.document.Theme.ThemeColors.Hyperlink);
            Writer.WriteThemeColorElement("folHlink", this.document.Theme.ThemeColors.FollowedHyperlink);

            Writer.WriteEndElement();
        }

        private void ExportFontScheme()
        {
            // Major and minor fonts each get a latin typeface from the theme fonts, plus ea and cs
            // elements with empty typefaces. Every start element here pairs with one
            // WriteEndElement, and the last one closes fontScheme.
            Writer.WriteDmlMainStartElement("fontScheme");
            Writer.WriteAttributeString("name", this.document.Theme.ThemeFonts.Name);

            Writer.WriteDmlMainStartElement("majorFont");
            Writer.WriteDmlMainStartElement("latin");
            Writer.WriteAttributeString("typeface", this.document.Theme.ThemeFonts.Major.ToString());
            Writer.WriteEndElement();
            Writer.WriteDmlMainStartElement("ea");
            Writer.WriteAttributeString("typeface", string.Empty);
            Writer.WriteEndElement();
            Writer.WriteDmlMainStartElement("cs");
            Writer.WriteAttributeString("typeface", string.Empty);
            Writer.WriteEndElement();
            Writer.WriteEndElement();

            Writer.WriteDmlMainStartElement("minorFont");
            Writer.WriteDmlMainStartElement("latin");
            Writer.WriteAttributeString("typeface", this.document.Theme.ThemeFonts.Minor.ToString());
            Writer.WriteEndElement();
            Writer.WriteDmlMainStartElement("ea");
            Writer.WriteAttributeString("typeface", string.Empty);
            Writer.WriteEndElement();
            Writer.WriteDmlMainStartElement("cs");
            Writer.WriteAttributeString("typeface", string.Empty);
            Writer.WriteEndElement();
            Writer.WriteEndElement();

            Writer.WriteEndElement();
        }

        private void ExportFormatScheme()
        {
            // Passes the cached resource text to WriteRow.
            Writer.WriteRow(this.FormatScheme);
        }

        /// <summary>
        /// Reads the format scheme from a manifest resource of the executing assembly, named from
        /// RadRichTextEditor.DEFAULT_NAMESPACE plus a fixed suffix. A missing resource throws
        /// ArgumentNullException and empty content throws Exception, so a normal return always
        /// carries text.
        /// </summary>
        private string GetFormatScheme()
        {
            string resultXml = string.Empty, resourceUri = "Docx/Resources/ThemeFormatScheme.xml";

            var anAssembly = new System.Reflection.AssemblyName(GetType().Assembly.FullName);
            var packUriSource = "/" + anAssembly.Name + ";component/" + resourceUri;
            new System.Uri(packUriSource, System.UriKind.Relative);

            // The static lock serializes resource reads across all instances.
            lock (syncRoot)
            {
                using (Stream resourceStream = Assembly.GetExecutingAssembly().GetManifestResourceStream(RadRichTextEditor.DEFAULT_NAMESPACE + ".Documents.WPF.Flow.FormatProviders.OpenXml.Docx.Resources.ThemeFormatScheme.xml"))
                {
                    if (resourceStream == null)
                    {
                        throw new ArgumentNullException();
                    }

                    using (StreamReader reader = new StreamReader(resourceStream))
                    {
                        resultXml = reader.ReadToEnd();

                        if (string.IsNullOrEmpty(resultXml))
                        {
                            throw new Exception("Format scheme is null or empty.");
                        }

                        return resultXml;
                    }
                }
            }
        }

        /// <summary>
        /// Static lock object shared by every DocumentThemeExporter.
        /// </summary>
        private static object syncRoot = new object();
    }
}
