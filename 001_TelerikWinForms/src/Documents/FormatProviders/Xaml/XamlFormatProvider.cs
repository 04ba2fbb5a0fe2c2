/*
 * Reads and writes RadDocument content as XAML text and also loads and saves standalone
 * stylesheets. Export first prepares the document's serialization data, then WriteXaml walks the
 * object graph recursively. It writes attributes, composite property elements and the content
 * property of each element. Import takes one of two paths. When WPF's XamlReader can be found by
 * reflection it parses the text; otherwise Load reads the XML by hand, using a depth-to-parent map
 * to attach each element. Either way the result then gets hyperlink clean-up, fix-ups based on the
 * written version number, and the image and UI-container import events.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Xml;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.RichTextEditor.UI;
using ImageExportMode = Telerik.WinForms.Documents.FormatProviders.Html.ImageExportMode;

namespace Telerik.WinForms.Documents.FormatProviders.Xaml
{
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents.Lists;

    /// <summary>
    /// Plugs the XAML format into the document format provider base. The same instance holds the
    /// export and import settings whose events are raised while images and UI containers are
    /// written or read.
    /// </summary>
    [DefaultDocumentFormatProvider]
    public class XamlFormatProvider : DocumentFormatProviderBase, IConfigurableXamlFormatProvider
    {
        /// <summary>
        /// Written as the version attribute on every exported document root. Import compares the
        /// parsed version against 1.1, 1.2 and 1.3 to decide which fix-ups to run, so documents at
        /// this version get none.
        /// </summary>
        private static readonly string VERSION = "1.4";
        private static readonly string NAME = "XamlFormatProvider";
        /// <summary>
        /// Only ".xaml" is advertised for this provider.
        /// </summary>
        private static readonly IEnumerable<string> SUPPORTED_EXTENSIONS = new string[] { ".xaml" };

        /// <summary>
        /// Cached MethodInfos for XamlReader.Parse(string) and XamlReader.Load(Stream). They are
        /// static, so one successful lookup in TryLoadXamlReaderMethods serves every instance; both
        /// stay null when WPF cannot be loaded.
        /// </summary>
        private static MethodInfo parseMethod;
        private static MethodInfo loadMethod;

        /// <summary>
        /// Replaced only through the property setters, which reject null, so Export and Import can
        /// use them without checks.
        /// </summary>
        private XamlExportSettings exportSettings;
        private XamlImportSettings importSettings;

        ////convenient converters - nice to have instances instead of creating new for each property
        private SizeFConverter sizeFConverter = new SizeFConverter();
        private SingleConverter singleConverter = new SingleConverter();
        private System.Drawing.ColorConverter colorConverter = new System.Drawing.ColorConverter();
        private BooleanConverter boolCoverter = new BooleanConverter();
        private Int32Converter int32Converter = new Int32Converter();
        /// <summary>
        /// The table and padding converters turn the attribute strings of tables and cells back
        /// into objects in the hand-written reader.
        /// </summary>
        private TableBordersConverter tableBorderConverter = new TableBordersConverter();
        private TableCellBordersConverter tableCellBorderConverter = new TableCellBordersConverter();
        private TableWidthUnitConverter unitConverter = new TableWidthUnitConverter();
        private System.Windows.Forms.PaddingConverter paddingConverter = new System.Windows.Forms.PaddingConverter();
        private TableGridColumnWidthsSerializationInfoConverter tableGridWidthsConverter = new TableGridColumnWidthsSerializationInfoConverter();

        /// <summary>
        /// Starts with default export and import settings, so events and image modes have defined
        /// behaviour without any setup.
        /// </summary>
        public XamlFormatProvider()
            : base()
        {
            this.exportSettings = new XamlExportSettings();
            this.importSettings = new XamlImportSettings();
        }

        public override string Name
        {
            get
            {
                return NAME;
            }
        }

        public override IEnumerable<string> SupportedExtensions
        {
            get
            {
                return SUPPORTED_EXTENSIONS;
            }
        }

        public override bool CanImport
        {
            get
            {
                return true;
            }
        }

        public override bool CanExport
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Static access to the format version that Export stamps into the root element.
        /// </summary>
        public static string Version
        {
            get
            {
                return XamlFormatProvider.VERSION;
            }
        }

        /// <summary>
        /// Assigning null throws through Guard, so the provider always holds a settings object.
        /// </summary>
        public XamlExportSettings ExportSettings
        {
            get
            {
                return this.exportSettings;
            }

            set
            {
                Guard.ThrowExceptionIfNull(value, "ExportSettings");

                this.exportSettings = value;
            }
        }

        public XamlImportSettings ImportSettings
        {
            get
            {
                return this.importSettings;
            }

            set
            {
                Guard.ThrowExceptionIfNull(value, "ImportSettings");

                this.importSettings = value;
            }
        }

        /// <summary>
        /// The whole stream is read into a string and passed to Import(string). Disposing the
        /// StreamReader also closes the input stream.
        /// </summary>
        public override RadDocument Import(Stream input)
        {
            string xamlContent;
            using (StreamReader reader = new StreamReader(input))
            {
                xamlContent = reader.ReadToEnd();
                return this.Import(xamlContent);
            }
        }

        /// <summary>
        /// Returns the version of the Xaml, but also strips it from the xaml.
        /// </summary>
        private static string StripVersion(ref string xaml)
        {
            // Matches the version attribute followed by a quoted number of two dot-separated digit
            // groups, for example Version="1.2", and captures 1.2 in the versionNumber group.
            var match = System.Text.RegularExpressions.Regex.Match(xaml, XamlWriter.VersionAttribute + "=\\\"(?<versionNumber>[0-9]+\\.[0-9]+)\\\"");
            string versionAttr = match.Value;
            if (!String.IsNullOrEmpty(versionAttr))
            {
                // The matched attribute text is cut out of the XAML, so the text passed on to
                // parsing no longer carries it.
                xaml = xaml.Remove(match.Index, versionAttr.Length);
            }
            // With no match the group value is an empty string, which the caller then fails to
            // parse as a number.
            return match.Groups["versionNumber"].Value;
        }

        /// <summary>
        /// The writer is flushed but not disposed, so the output stream stays open and remains
        /// owned by the caller.
        /// </summary>
        public override void Export(RadDocument document, Stream output)
        {
            string xamlContent = this.Export(document);
            StreamWriter writer = new StreamWriter(output);
            writer.Write(xamlContent);
            writer.Flush();
        }

        /// <summary>
        /// Parses the version, builds the document, then applies hyperlink clean-up,
        /// version-dependent fix-ups and the import events, in that order.
        /// </summary>
        public RadDocument Import(string input)
        {
            string version = StripVersion(ref input);
            version = version.Trim('"');
            double ver = 1.1;
            // When parsing fails, TryParse sets ver to 0 rather than leaving 1.1. A document
            // without a version attribute therefore takes every fix-up below.
            Double.TryParse(version, NumberStyles.Any, CultureInfo.InvariantCulture, out ver);

            RadDocument document;
            // WPF's XamlReader is preferred when it can be loaded; its result is cast directly to
            // RadDocument.
            if (XamlFormatProvider.TryLoadXamlReaderMethods())
            {
                document = (RadDocument)parseMethod.Invoke(null, new object[] { input });
            }
            else
            {
                // Fallback when XamlReader is unavailable: the hand-written Load builds only the
                // elements and attributes it recognizes.
                TextReader stringReader = new StringReader(input);
                using (XmlReader reader = new XmlTextReader(stringReader))
                {
                    document = this.Load(reader);
                }
            }

            // Turns per-inline hyperlink data into paired range start and end markers. Load runs
            // this as well, so on the fallback path it runs twice.
            XamlFormatProvider.CleanObsoleteHyperlinks(document);

            // The checks are nested so older files get every later fix too. Version 1.1 or lower
            // runs FixLists, FixBreaks and FixImportOfLinkedLists; 1.2 runs the last two; 1.3 runs
            // only FixImportOfLinkedLists; 1.4 runs none.
            if (ver <= 1.3)
            {
                if (ver <= 1.2)
                {
                    if (ver <= 1.1)
                    {
                        XamlFormatProvider.FixLists(document);
                    }
                    XamlFormatProvider.FixBreaks(document);
                }
                XamlFormatProvider.FixImportOfLinkedLists(document);
            }

            // Despite its name, this raises the import-side events for images and UI containers on
            // the freshly built document.
            this.HandleImagesAndContainersExport(document);

            return document;
        }

        /// <summary>
        /// Adjusts the left indent of list paragraphs read from files of version 1.1 or lower,
        /// where the indent was stored without subtracting the list indent.
        /// </summary>
        private static void FixLists(RadDocument document)
        {
            foreach (Paragraph paragraph in document.EnumerateChildrenOfType<Paragraph>())
            {
                if (paragraph.IsInList)
                {
                    //in old versions the paragraph left indent was not corrected by subtracting the list indent, therefore we need to correct it
                    if (paragraph.GetPropertyValueSource(Paragraph.LeftIndentProperty) == RadValueSource.Local)
                    {
                        // A local value of 30 over an inherited 0 gives dif = 30. Clearing exposes
                        // the inherited 0, which is set back to 30, and the subtraction below then
                        // leaves 6.
                        double dif = paragraph.LeftIndent;
                        paragraph.ClearValue(Paragraph.LeftIndentProperty);
                        paragraph.LeftIndent = paragraph.LeftIndent + dif;
                    }
                    // Runs for every list paragraph, local value or not. A paragraph with only an
                    // inherited indent of 24 ends with 0.
                    paragraph.LeftIndent = paragraph.LeftIndent - 24d;
                }
            }
        }

        /// <summary>
        /// Replaces spans whose text embeds page-break or line-break symbols with separate text
        /// spans and Break inlines.
        /// </summary>
        private static void FixBreaks(RadDocument document)
        {
            // Spans are collected first because the second loop inserts and removes inlines, which
            // would disturb the enumeration of the document.
            List<Span> spansWithBreaks = new List<Span>();
            foreach (Span span in document.EnumerateChildrenOfType<Span>())
            {
                if (span.Text.Contains(FormattingSymbolLayoutBox.PAGE_BREAK) ||
                    span.Text.Contains(FormattingSymbolLayoutBox.LINE_BREAK))
                {
                    spansWithBreaks.Add(span);
                }
            }

            foreach (Span span in spansWithBreaks)
            {
                // The span's parent is cast to Paragraph; a span placed under any other parent
                // would make this cast throw.
                Paragraph spanParagraph = (Paragraph)span.Parent;
                Inline previousInlineToAdd = span;

                // For text A, line break, text B, the pieces are "A", the break symbol and "B".
                // They are inserted in that order after the original span, each copying its
                // formatting.
                foreach (string spanText in XamlFormatProvider.SplitByBreaks(span))
                {
                    Span newInlineToAdd = XamlFormatProvider.GetNewInlineToAdd(spanText);
                    newInlineToAdd.CopyPropertiesFrom(span);
                    spanParagraph.Inlines.AddAfter(previousInlineToAdd, newInlineToAdd);
                    previousInlineToAdd = newInlineToAdd;
                }

                // The original span is removed only after all its pieces are in place, so the
                // anchor for AddAfter exists throughout the loop.
                spanParagraph.Inlines.Remove(span);
            }
        }

        /// <summary>
        /// For each paragraph style that has a linked style, copies the linked style's span
        /// properties into the paragraph style's own span properties.
        /// </summary>
        private static void FixImportOfLinkedLists(RadDocument document)
        {
            foreach (StyleDefinition styleDefinition in document.StyleRepository)
            {
                if (styleDefinition.LinkedStyle != null && styleDefinition.Type == StyleType.Paragraph)
                {
                    styleDefinition.SpanProperties.CopyPropertiesFrom(styleDefinition.LinkedStyle.SpanProperties);
                }
            }
        }

        /// <summary>
        /// A piece equal to a break symbol becomes a Break of the matching type; any other text
        /// becomes a plain Span.
        /// </summary>
        private static Span GetNewInlineToAdd(string spanText)
        {
            if (spanText == FormattingSymbolLayoutBox.LINE_BREAK ||
                spanText == FormattingSymbolLayoutBox.PAGE_BREAK)
            {
                return new Break(Break.GetBreakType(spanText));
            }
            else
            {
                return new Span(spanText);
            }
        }

        /// <summary>
        /// Lazily splits the span text into runs of ordinary characters and single-character break
        /// pieces, in their original order.
        /// </summary>
        private static IEnumerable<string> SplitByBreaks(Span span)
        {
            // Only the first character of each break constant is used for splitting.
            char PAGE_BREAK = FormattingSymbolLayoutBox.PAGE_BREAK[0];
            char LINE_BREAK = FormattingSymbolLayoutBox.LINE_BREAK[0];

            StringBuilder sb = new StringBuilder();

            string spanText = span.Text;

            for (int i = 0; i < spanText.Length; i++)
            {
                char symbol = spanText[i];
                if (symbol == PAGE_BREAK || symbol == LINE_BREAK)
                {
                    if (sb.Length > 0)
                    {
                        yield return sb.ToString();
                        sb.Clear();
                    }
                    // Each break character is yielded on its own after any pending text. Two
                    // adjacent breaks give two break pieces and no empty text between them.
                    yield return symbol.ToString();
                }
                else
                {
                    sb.Append(symbol);
                }
            }

            // Emits trailing text after the last break; text with no breaks comes back as one
            // piece.
            if (sb.Length > 0)
            {
                yield return sb.ToString();
            }
        }

        /// <summary>
        /// Walks every inline after import. For images, inline or floating, it raises ImageImported
        /// and finishes image initialization. For UI containers, inline or floating, it raises
        /// InlineUIContainerImported and may remove the container.
        /// </summary>
        private void HandleImagesAndContainersExport(RadDocument document)
        {
            foreach (Telerik.WinForms.Documents.Model.Inline inline in document.EnumerateChildrenOfType<Telerik.WinForms.Documents.Model.Inline>())
            {
                if (inline is ImageInline || inline is FloatingImageBlock)
                {
                    ImageInline imageInline = inline as ImageInline;
                    if (imageInline == null)
                    {
                        imageInline = ((FloatingImageBlock)inline).ImageInline;
                    }

                    ImageImportedEventArgs args = new ImageImportedEventArgs(imageInline);
                    // Handlers receive the image before EndInitialization, so they can change it
                    // first.
                    this.ImportSettings.OnImageImported(args);

                    // Called for every image after its event, whether or not a handler changed
                    // anything.
                    imageInline.EndInitialization();
                }
                else if (inline is InlineUIContainer || inline is FloatingUIContainer)
                {
                    InlineUIContainer inlineUIContainer = inline as InlineUIContainer;
                    if (inlineUIContainer == null)
                    {
                        inlineUIContainer = ((FloatingUIContainer)inline).UIContainer;
                    }

                    InlineUIContainerImportedEventArgs args = new InlineUIContainerImportedEventArgs(inlineUIContainer);
                    this.ImportSettings.OnInlineUIContainerImported(args);
                    // A handler that sets SkipFromImport drops the container from its parent's
                    // children; for a floating container this is the inner InlineUIContainer.
                    if (args.SkipFromImport)
                    {
                        inlineUIContainer.Parent.Children.Remove(inlineUIContainer);
                    }
                }
            }
        }

        /// <summary>
        /// Prepares the document's layout and serialization data, writes the XAML tree starting at
        /// the document as root, and returns the resulting string.
        /// </summary>
        public string Export(RadDocument document)
        {
            // Layout and annotation reindexing come first so the populate calls and the writer see
            // current positions and marker IDs.
            document.EnsureDocumentMeasuredAndArranged();
            document.ReindexAnnotationMarkers();
            document.PopulateListSerializationData();
            document.PopulateStylesData();
            document.PopulateDocumentVariablesData();
            document.PopulateCaptionData();
            
            XamlWriter xamlWriter = new XamlWriter();
            xamlWriter.StartDocument();
            // isRoot true makes WriteXaml emit the XAML namespace, the namespace prefixes and the
            // version attribute on the RadDocument element.
            XamlFormatProvider.WriteXaml(false, document, xamlWriter, true, this.ExportSettings);
            string result;
            xamlWriter.EndDocument(out result);
            // Styles and Captions are cleared once the text is produced, so they hold populated
            // data only during the write.
            document.Styles.Clear();
            document.Captions.Clear();
            return result;
        }

        /// <summary>
        /// Converts hyperlink data carried on individual inlines, and Hyperlink inlines themselves,
        /// into HyperlinkRangeStart and HyperlinkRangeEnd pairs around the linked inlines.
        /// </summary>
        private static void CleanObsoleteHyperlinks(RadDocument document)
        {
            // The whole pass is skipped when the document contains no Hyperlink element.
            if (document.EnumerateChildrenOfType<Hyperlink>().FirstOrDefault() == null)
            {
                return;
            }

            // Closes an open range by appending a paired end marker; with no open range it does
            // nothing, so callers can call it unconditionally.
            Action<Paragraph, HyperlinkRangeStart> addHyperlinkEnd = (paragraph, hyperlinkStart) =>
            {
                if (hyperlinkStart == null)
                {
                    return;
                }

                HyperlinkRangeEnd end = new HyperlinkRangeEnd();
                end.PairWithStart(hyperlinkStart);
                paragraph.Inlines.Add(end);
            };

            // Paragraphs are snapshotted with ToList because their inline collections are rebuilt
            // inside the loop.
            foreach (Paragraph paragraph in document.EnumerateChildrenOfType<Paragraph>().ToList())
            {
                List<Inline> inlines = new List<Inline>();
                foreach (Inline inline in paragraph.Inlines)
                {
                    inlines.Add(inline);
                }
                // The inlines are copied out, the paragraph is emptied, and everything is re-added
                // in order with range markers inserted between.
                paragraph.Inlines.Clear();

                HyperlinkRangeStart rangeStart = null;
                foreach (Inline inline in inlines)
                {
                    if (inline.IsHyperlinkInternal)
                    {
                        if (rangeStart != null)
                        {
                            // Adjacent linked inlines share one range only while both URI and
                            // target match. Inlines A and B on uri1 followed by C on uri2 give
                            // start1, A, B, end1, start2, C, end2.
                            if (rangeStart.HyperlinkInfo.NavigateUri != inline.URLInternal ||
                                rangeStart.HyperlinkInfo.Target != inline.TargetInternal)
                            {
                                addHyperlinkEnd(paragraph, rangeStart);

                                rangeStart = null;
                            }
                        }

                        // Opens a new range from the current inline's URI and target. The start
                        // marker goes in before the inline itself is added below.
                        if (rangeStart == null)
                        {
                            rangeStart = new HyperlinkRangeStart();
                            rangeStart.HyperlinkInfo = new HyperlinkInfo
                            {
                                NavigateUri = inline.URLInternal,
                                Target = inline.TargetInternal
                            };
                            paragraph.Inlines.Add(rangeStart);
                        }

                        // The per-inline URL is cleared so the link now lives only in the range
                        // markers.
                        inline.URLInternal = null;

                        Span span = inline as Span;
                        if (span != null)
                        {
                            // Local underline and fore colour are cleared so the hyperlink style
                            // assigned next supplies the link appearance.
                            span.ClearValue(Span.UnderlineColorProperty);
                            span.ClearValue(Span.UnderlineDecorationProperty);
                            span.ClearValue(Span.ForeColorProperty);
                            span.Style = document.HyperlinkStyle;
                        }
                    }
                    else
                    {
                        addHyperlinkEnd(paragraph, rangeStart);

                        rangeStart = null;
                    }

                    // A Hyperlink inline is replaced by a plain Span with the same properties and
                    // content; other inlines are re-added as they are.
                    if (inline is Hyperlink)
                    {
                        Span newSpan = new Span();
                        newSpan.CopyPropertiesFrom(inline);
                        newSpan.CopyContentFrom(inline);
                        paragraph.Inlines.Add(newSpan);
                    }
                    else
                    {
                        paragraph.Inlines.Add(inline);
                    }
                }

                // Closes a range still open at the end of the paragraph, so ranges never span
                // paragraph boundaries.
                addHyperlinkEnd(paragraph, rangeStart);
                rangeStart = null;
            }
        }

        /// <summary>
        /// Writes one object and, through recursion, all its composite properties and content
        /// children. Type-convertible objects become a single value; everything else becomes an
        /// element with attributes.
        /// </summary>
        private static void WriteXaml(bool isStylesheet, object objectToWrite, XamlWriter xamlWriter, bool isRoot = false, XamlExportSettings xamlExportSettings = null)
        {
            // Recursive calls always pass the settings on. Only SaveStylesheet passes null, and it
            // gets default settings here.
            if (xamlExportSettings == null)
            {
                xamlExportSettings = new XamlExportSettings();
            }

            DocumentElement element = objectToWrite as DocumentElement;
            Func<PropertyInfo, bool> predicate = null;

            // UI containers are handed entirely to ExportInlineUIContainer and never go through
            // the generic property writer.
            if (element is InlineUIContainer)
            {
                XamlFormatProvider.ExportInlineUIContainer(element, xamlExportSettings, xamlWriter);
                return;
            }

            if (element is ImageInline)
            {
                // The export mode decides whether an image is skipped, written with raw data but
                // no UriSource, written with UriSource but no raw data, or replaced by XAML
                // supplied from the ImageExporting event.
                switch (xamlExportSettings.ImageExportMode)
                {
                    case ImageExportMode.None:
                        // Do not export images at all.
                        return;
                    // RawData and any mode not listed drop the UriSource property from the written
                    // attributes.
                    case ImageExportMode.RawData:
                    default:
                        // Do not export UriSource.
                        predicate = (x => x.Name != "UriSource");
                        break;
                    // Whatever non-empty XAML the handler supplies is written verbatim in place of
                    // the image; empty content writes nothing.
                    case ImageExportMode.ImageExportingEvent:
                        ImageExportingEventArgs args = new ImageExportingEventArgs((ImageInline)element);
                        xamlExportSettings.OnImageExporting(args);
                        if (!String.IsNullOrEmpty(args.XamlContent))
                        {
                            xamlWriter.WriteRaw(args.XamlContent);
                        }
                        return;
                    // The reverse of RawData mode: the image is referenced by its URI and its
                    // embedded bytes are left out.
                    case ImageExportMode.UriSource:
                        // Do not export raw data.
                        predicate = (x => x.Name != "RawData");
                        break;
                }
            }

            Span spanElement = element as Span;
            // Spans with null or empty text, Break included, are not written at all.
            if (spanElement != null && string.IsNullOrEmpty(spanElement.Text))
            {
                return;
            }

            // Objects with a type converter are written through WriteObject and get no child
            // elements.
            if (XamlWriter.HasTypeConverter(objectToWrite.GetType()))
            {
                xamlWriter.WriteObject(objectToWrite);
            }
            else
            {
                xamlWriter.StartElement(objectToWrite);
                // Only the root element carries the namespace declarations. A document root also
                // carries the version attribute that Import later strips and compares.
                if (isRoot)
                {
                    xamlWriter.WriteAttribute("xmlns", "http://schemas.microsoft.com/winfx/2006/xaml/presentation");
                    if (!isStylesheet)
                    {
                        xamlWriter.WriteNamespacePrefixes((RadDocument)objectToWrite);
                        // This attribute is the one StripVersion searches for when the file is
                        // read back.
                        xamlWriter.WriteAttribute(XamlWriter.VersionAttribute, XamlFormatProvider.Version);
                    }
                    else
                    {
                        xamlWriter.WriteNamespacePrefixes(null);
                    }
                }
                // The predicate from the image switch, when set, leaves out UriSource or RawData
                // here; for other elements it stays null.
                xamlWriter.WriteProperties(objectToWrite, predicate);
                // Composite properties are written as property elements after the attributes and
                // before the content children.
                XamlFormatProvider.WriteCompositeProperties(objectToWrite, xamlWriter, xamlExportSettings);
                object content;
                // The content property's value is written as child elements: each item of a
                // collection in order, or a single non-collection value directly. An empty
                // collection writes nothing.
                if (xamlWriter.TryGetContentPropertyValue(objectToWrite, out content))
                {
                    ICollection collection = content as ICollection;
                    if (collection != null)
                    {
                        if (collection.Count > 0)
                        {
                            foreach (object child in collection)
                            {
                                XamlFormatProvider.WriteXaml(false, child, xamlWriter, false, xamlExportSettings);
                            }
                        }
                    }
                    else
                    {
                        XamlFormatProvider.WriteXaml(false, content, xamlWriter, false, xamlExportSettings);
                    }
                }
                xamlWriter.EndElement();
            }
        }

        /// <summary>
        /// Raises InlineUIContainerExporting and writes the container's XAML only when the handler
        /// supplies it.
        /// </summary>
        private static void ExportInlineUIContainer(DocumentElement documentElement, XamlExportSettings xamlExportSettings, XamlWriter xamlWriter)
        {
            InlineUIContainer inlineUIContainer = (InlineUIContainer)documentElement;

            string content = string.Empty;

            InlineUIContainerExportingEventArgs args = new InlineUIContainerExportingEventArgs(inlineUIContainer);
            xamlExportSettings.OnInlineUIContainerExporting(args);

            // UseSerializer sets the content to null and None leaves it empty, so only
            // UseXamlContent with non-empty XamlContent produces output.
            switch (args.ExportMode)
            {
                case InlineUIContainerExportMode.UseSerializer:
                    content = null;
                    break;

                case InlineUIContainerExportMode.UseXamlContent:
                    content = args.XamlContent;
                    break;

                case InlineUIContainerExportMode.None:
                    break;
            }

            // The supplied text goes out raw, so it must already be well-formed XAML that fits at
            // this position.
            if (!string.IsNullOrEmpty(content))
            {
                xamlWriter.WriteRaw(content);
            }
        }

        /// <summary>
        /// Writes each property marked with the composite-serializable attribute as a property
        /// element holding the serialized value.
        /// </summary>
        private static void WriteCompositeProperties(object obj, XamlWriter xamlWriter, XamlExportSettings exportSettings)
        {
            // Properties come from a reflection cache keyed by the runtime type, so derived types
            // get their own property lists.
            var compositePropertiesInDocument = ReflectionCache.PropertiesByType[obj.GetType()];
            for (int j = 0; j < compositePropertiesInDocument.Length; j++)
            {
                var property = compositePropertiesInDocument[j];
                XamlCompositePropertySerializableAttribute xamlCompositePropertySerializableAttribute;
                if (XamlFormatProvider.TryGetXamlCompositePropertySerializableAttribute(property, out xamlCompositePropertySerializableAttribute))
                {
                    var value = property.GetValue(obj, null);

                    if (value != null)
                    {
                        // Values that report ShouldSerialize false are skipped, as are null
                        // values.
                        if (value is ISupportShouldSerialize && !((ISupportShouldSerialize)value).ShouldSerialize())
                        {
                            continue;
                        }
                        ICollection collection = value as ICollection;
                        if (collection != null)
                        {
                            // A collection gets a property element only when it has items, so an
                            // empty collection leaves no trace in the output.
                            if (collection.Count > 0)
                            {
                                xamlWriter.StartElementForCompositeProperty(obj, property);
                                foreach (object child in collection)
                                {
                                    XamlFormatProvider.WriteXaml(false, child, xamlWriter, false, exportSettings);
                                }
                                xamlWriter.EndElement();
                            }
                        }
                        else
                        {
                            // A single value is wrapped in its property element and written
                            // recursively through WriteXaml.
                            xamlWriter.StartElementForCompositeProperty(obj, property);
                            XamlFormatProvider.WriteXaml(false, value, xamlWriter, false, exportSettings);
                            xamlWriter.EndElement();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Scans the cached custom attributes of the property and returns the first
        /// composite-serializable attribute found.
        /// </summary>
        private static bool TryGetXamlCompositePropertySerializableAttribute(PropertyInfo property, out XamlCompositePropertySerializableAttribute xamlCompositePropertySerializableAttribute)
        {
            object[] customAttributes = ReflectionCache.CustomAttributesByMemberInfo[property];
            for (int i = 0; i < customAttributes.Length; i++)
            {
                xamlCompositePropertySerializableAttribute = customAttributes[i] as XamlCompositePropertySerializableAttribute;
                if (xamlCompositePropertySerializableAttribute != null)
                {
                    return true;
                }
            }
            xamlCompositePropertySerializableAttribute = null;
            return false;
        }

        //----------------------------------- Stylesheet R/W methods ---------------------------------//

        public static Stylesheet LoadStylesheet(Stream input)
        {
            // Without WPF's XamlReader no stylesheet can be loaded and null is returned; a parsed
            // result of another type also gives null through the as cast.
            if (XamlFormatProvider.TryLoadXamlReaderMethods())
            {
                var data = loadMethod.Invoke(null, new object[] { input });
                return data as Stylesheet;
            }
            else
            {
                return null;
            }
        }

        // we´re singling out a stylesheet to work with (outside RadDocument)
        public static void SaveStylesheet(Stylesheet stylesheet, Stream output)
        {
            // Writes a Stylesheet as a standalone XAML root with no version attribute, using
            // default export settings.
            XamlWriter xamlWriter = new XamlWriter();
            xamlWriter.StartDocument();
            // The stylesheet's namespace is mapped to prefix "d" before writing, so its elements
            // are emitted with that prefix.
            xamlWriter.Prefixes[new NamespaceInfo(stylesheet.GetType())] = "d";
            // isStylesheet true takes the root branch that writes namespace prefixes without a
            // document and skips the version attribute.
            XamlFormatProvider.WriteXaml(true, stylesheet, xamlWriter, true, null);

            string result;
            xamlWriter.EndDocument(out result);

            StreamWriter writer = new StreamWriter(output);
            writer.Write(result);
            writer.Flush();
        }

        /// <summary>
        /// Reads the XML by hand. parents maps each depth to the object that owns elements found at
        /// that depth. Each handler registers the object it creates at depth + 1, so that object's
        /// children dispatch to it.
        /// </summary>
        private RadDocument Load(XmlReader reader)
        {
            // An empty reader returns null; Import then passes that null on to
            // CleanObsoleteHyperlinks.
            if (!reader.Read())
            {
                return null;
            }

            // Entries at deeper levels stay in the map until a later sibling registers its own
            // object at the same depth and overwrites them.
            Dictionary<int, object> parents = new Dictionary<int, object>();
            RadDocument document = new RadDocument();
            // The root's children sit one level below the root, so the document becomes their
            // parent.
            parents.Add(reader.Depth + 1, document);

            string cp;
            // Page size, layout mode and page view margin are read from the root element's
            // attributes before the loop advances past it.
            cp = reader.GetAttribute("DefaultPageLayoutSettings");
            if (!String.IsNullOrEmpty(cp))
            {
                SizeF sizeF = (SizeF)this.sizeFConverter.ConvertFromInvariantString(cp);
                document.DefaultPageLayoutSettings.Width = sizeF.Width;
                document.DefaultPageLayoutSettings.Height = sizeF.Height;
            }

            cp = reader.GetAttribute("LayoutMode");
            if (!String.IsNullOrEmpty(cp))
            {
                document.LayoutMode = (DocumentLayoutMode)Enum.Parse(typeof(DocumentLayoutMode), cp);
            }

            cp = reader.GetAttribute("PageViewMargin");
            if (!String.IsNullOrEmpty(cp))
            {
                document.PageViewMargin = (SizeF)this.sizeFConverter.ConvertFromInvariantString(cp);
            }

            // Every node is visited; the checks below reduce this to start elements below the root
            // whose depth has a registered parent.
            while ((reader.Read()))
            {
                // Depth 0 is the root itself, whose attributes were already read.
                if (reader.Depth == 0)
                {
                    continue;
                }

                // Nameless nodes such as text and whitespace are ignored.
                if (String.IsNullOrEmpty(reader.Name))
                {
                    continue;
                }

                // End elements and other non-start nodes carry nothing to build.
                if (!reader.IsStartElement())
                {
                    continue;
                }

                // With no parent at this depth the element and its whole subtree are skipped, so
                // unknown branches cost no dispatch.
                if (!parents.ContainsKey(reader.Depth))
                {
                    reader.Skip();
                    continue;
                }

                // String entries mark the Lists and ListStyles property elements registered by
                // ReadSection; their children are list entries, not document content.
                if (parents[reader.Depth] is string)
                {
                    string parent = (string)parents[reader.Depth];
                    // Each child element of Lists becomes a ListSerializationData entry carrying
                    // its numeric ID and StyleID attributes.
                    if (parent == "Lists")
                    {
                        ListSerializationData serializationData = new ListSerializationData();
                        string attr = reader.GetAttribute("ID");
                        if (attr != null)
                        {
                            serializationData.ID = (int)this.int32Converter.ConvertFromInvariantString(attr);
                        }

                        attr = reader.GetAttribute("StyleID");
                        if (attr != null)
                        {
                            serializationData.StyleID = (int)this.int32Converter.ConvertFromInvariantString(attr);
                        }

                        document.Lists.Add(serializationData);
                    }
                    // Each child element of ListStyles becomes a ListStyle, registered one level
                    // down so its own children are read as level styles.
                    if (parent == "ListStyles")
                    {
                        ListStyle style = new ListStyle();
                        string attr = reader.GetAttribute("ID");
                        if (attr != null)
                        {
                            style.ID = (int)this.int32Converter.ConvertFromInvariantString(attr);
                        }

                        document.ListStyles.Add(style);
                        // Registering the style here sends its child elements to the ListStyle
                        // branch further down.
                        parents[reader.Depth + 1] = style;
                    }
                }
                else
                {
                    // The parent's type selects the handler: document to section, section or cell
                    // to block, table to row, row to cell, paragraph to inline.
                    if (parents[reader.Depth] is RadDocument)
                    {
                        XamlFormatProvider.ReadSection(reader, parents);
                    }
                    else if (parents[reader.Depth] is Section)
                    {
                        this.ReadBlock(reader, parents);
                    }
                    else if (parents[reader.Depth] is Table)
                    {
                        this.ReadTableRow(reader, parents);
                    }
                    else if (parents[reader.Depth] is TableRow)
                    {
                        this.ReadTableCell(reader, parents);
                    }
                    else if (parents[reader.Depth] is TableCell)
                    {
                        this.ReadBlock(reader, parents);
                    }
                    else if (parents[reader.Depth] is Paragraph)
                    {
                        this.ReadInline(reader, parents);
                    }
                    else if (parents[reader.Depth] is ListItemSerializationData)
                    {
                        // A ListItemSerializationData registered by ReadInline takes ListID and
                        // ListLevel from the attributes of its child element.
                        ListItemSerializationData serializationData = (ListItemSerializationData)parents[reader.Depth];
                        string attr = reader.GetAttribute("ListID");
                        if (attr != null)
                        {
                            serializationData.ListID = (int)this.int32Converter.ConvertFromInvariantString(attr);
                        }

                        attr = reader.GetAttribute("ListLevel");
                        if (attr != null)
                        {
                            serializationData.ListLevel = (int)this.int32Converter.ConvertFromInvariantString(attr);
                        }
                    }
                    else if (parents[reader.Depth] is ListStyle)
                    {
                        // Every element under a ListStyle is appended as another level, so levels
                        // keep their document order.
                        ListStyle style = (ListStyle)parents[reader.Depth];
                        ListLevelStyle levelStyle = new ListLevelStyle();
                        string attr = reader.GetAttribute("FontFamily");
                        if (attr != null)
                        {
                            levelStyle.FontFamily = new FontFamily(attr);
                        }

                        attr = reader.GetAttribute("LevelText");
                        if (attr != null)
                        {
                            // A leading "{}" is the XAML escape for text that starts with a brace
                            // and is removed before the value is stored.
                            levelStyle.LevelText = attr.StartsWith("{}") ? attr.Substring(2) : attr;
                        }

                        attr = reader.GetAttribute("NumberingFormat");
                        if (attr != null)
                        {
                            levelStyle.NumberingFormat = (ListNumberingFormat)Enum.Parse(typeof(ListNumberingFormat), attr);
                        }

                        attr = reader.GetAttribute("StartingIndex");
                        if (attr != null)
                        {
                            levelStyle.StartingIndex = (int)this.int32Converter.ConvertFromInvariantString(attr);
                        }

                        attr = reader.GetAttribute("Indent");
                        if (attr != null)
                        {
                            levelStyle.Indent = double.Parse(attr, CultureInfo.InvariantCulture);
                        }

                        attr = reader.GetAttribute("HangingIndent");
                        if (attr != null)
                        {
                            levelStyle.HangingIndent = double.Parse(attr, CultureInfo.InvariantCulture);
                        }

                        style.Levels.Add(levelStyle);
                    }
                    else if (parents[reader.Depth] is HyperlinkRangeStart)
                    {
                        // The child element of a HyperlinkRangeStart replaces the start's
                        // HyperlinkInfo with one built from that child's attributes.
                        HyperlinkRangeStart start = (HyperlinkRangeStart)parents[reader.Depth];
                        start.HyperlinkInfo = new HyperlinkInfo();

                        string attr = reader.GetAttribute("NavigateUri");
                        if (attr != null)
                        {
                            start.HyperlinkInfo.NavigateUri = attr;
                        }

                        attr = reader.GetAttribute("Target");
                        if (attr != null)
                        {
                            start.HyperlinkInfo.Target = (HyperlinkTargets)Enum.Parse(typeof(HyperlinkTargets), attr);
                        }

                        attr = reader.GetAttribute("IsAnchor");
                        if (attr != null)
                        {
                            start.HyperlinkInfo.IsAnchor = (bool)this.boolCoverter.ConvertFromInvariantString(attr);
                        }
                    }
                }
            }

            // Hyperlink clean-up, list data rebuilding and annotation pairing need the whole tree,
            // so they run after the read loop.
            CleanObsoleteHyperlinks(document);
            RadDocument.RebuildListsData(document);
            document.PairAnnotationRanges();

            return document;
        }

        /// <summary>
        /// Builds a TableCell from the attributes of a t:TableCell element, appends it to the
        /// current row and registers it as the parent of its blocks.
        /// </summary>
        private void ReadTableCell(XmlReader reader, Dictionary<int, object> parents)
        {
            if (reader.Name != "t:TableCell")
            {
                throw new InvalidOperationException("invalid file format");
            }

            string attr = string.Empty;
            TableCell cell = new TableCell();
            attr = reader.GetAttribute("Background");
            if (!string.IsNullOrEmpty(attr))
            {
                // The string is converted to a System.Drawing.Color and then cast to the document
                // Color type.
                cell.Background = (Color)(System.Drawing.Color)colorConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("Borders");
            if (!string.IsNullOrEmpty(attr))
            {
                cell.Borders = (TableCellBorders)this.tableCellBorderConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("ColumnSpan");
            if (!string.IsNullOrEmpty(attr))
            {
                cell.ColumnSpan = int.Parse(attr, CultureInfo.InvariantCulture);
            }

            attr = reader.GetAttribute("RowSpan");
            if (!string.IsNullOrEmpty(attr))
            {
                cell.RowSpan = int.Parse(attr, CultureInfo.InvariantCulture);
            }

            attr = reader.GetAttribute("TextAlignment");
            if (!string.IsNullOrEmpty(attr))
            {
                cell.TextAlignment = (RadTextAlignment)Enum.Parse(typeof(RadTextAlignment), attr);
            }

            attr = reader.GetAttribute("VerticalAlignment");
            if (!string.IsNullOrEmpty(attr))
            {
                cell.VerticalAlignment = (RadVerticalAlignment)Enum.Parse(typeof(RadVerticalAlignment), attr);
            }

            // The parent is looked up with as and used directly; Load calls this only when the
            // entry at this depth is a TableRow.
            TableRow row = parents[reader.Depth] as TableRow;
            row.Cells.Add(cell);
            parents[reader.Depth + 1] = cell;
        }

        /// <summary>
        /// Paddings are written in the markup-extension form "{}{Left=1,Top=2,Right=3,Bottom=4}"; the plain
        /// "1, 2, 3, 4" form is read as well.
        /// </summary>
        private static Padding ParsePadding(string value, System.Windows.Forms.PaddingConverter converter)
        {
            // Each number may be negative and may carry a fractional part; the four keys must
            // appear in Left, Top, Right, Bottom order.
            Match match = Regex.Match(value, @"Left=(?<l>-?[\d.]+),\s*Top=(?<t>-?[\d.]+),\s*Right=(?<r>-?[\d.]+),\s*Bottom=(?<b>-?[\d.]+)");
            if (match.Success)
            {
                // Values are rounded to the nearest integer with Math.Round's default midpoint
                // rule, so 1.5 and 2.5 both become 2.
                Func<string, int> read = name => (int)Math.Round(double.Parse(match.Groups[name].Value, CultureInfo.InvariantCulture));
                return new Padding(read("l"), read("t"), read("r"), read("b"));
            }

            // Any other text, such as "1, 2, 3, 4", goes to the PaddingConverter; a format it
            // rejects throws.
            return (Padding)converter.ConvertFromInvariantString(value);
        }

        /// <summary>
        /// Handles the children of a Table: the Borders property element, other Table property
        /// elements, and table rows. Any other element throws.
        /// </summary>
        private void ReadTableRow(XmlReader reader, Dictionary<int, object> parents)
        {
            // Composite table properties are written as property elements before the rows: the
            // borders as text content, the others (such as the table look) are not read back.
            if (reader.Name == "t:Table.Borders")
            {
                Table owner = (Table)parents[reader.Depth];
                // ReadString takes the element's text content, which is trimmed before conversion;
                // whitespace-only text leaves the borders unchanged.
                string text = reader.ReadString();
                if (!string.IsNullOrWhiteSpace(text))
                {
                    owner.Borders = (TableBorders)this.tableBorderConverter.ConvertFromInvariantString(text.Trim());
                }

                return;
            }

            // The prefix check is ordinal and runs after the Borders check, so only the other
            // Table property elements are skipped with their subtrees.
            if (reader.Name.StartsWith("t:Table.", StringComparison.Ordinal))
            {
                reader.Skip();
                return;
            }

            if (reader.Name != "t:TableRow")
            {
                throw new InvalidOperationException("invalid file format");
            }

            TableRow row = new TableRow();
            string attr = reader.GetAttribute("Height");
            if (!string.IsNullOrEmpty(attr))
            {
                row.Height = double.Parse(attr, CultureInfo.InvariantCulture);
            }

            // The new row is registered one level down so its cell elements dispatch to
            // ReadTableCell.
            Table table = parents[reader.Depth] as Table;
            table.Rows.Add(row);
            parents[reader.Depth + 1] = row;
        }

        /// <summary>
        /// Blocks under a section or cell are paragraphs or tables; elements with any other name
        /// are ignored here.
        /// </summary>
        private void ReadBlock(XmlReader reader, Dictionary<int, object> parents)
        {
            if (reader.Name == "t:Paragraph")
            {
                this.ReadParagraph(reader, parents);
            }
            else if (reader.Name == "t:Table")
            {
                this.ReadTable(reader, parents);
            }
        }

        /// <summary>
        /// Builds a Table from the attributes of a t:Table element. It is attached and registered
        /// only when the parent is a block container.
        /// </summary>
        private void ReadTable(XmlReader reader, Dictionary<int, object> parents)
        {
            if (reader.Name != "t:Table")
            {
                throw new InvalidOperationException("invalid file format");
            }

            string attr = string.Empty;
            Table table = new Table();
            attr = reader.GetAttribute("Background");
            if (!string.IsNullOrEmpty(attr))
            {
                table.Background = (Color)(System.Drawing.Color)colorConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("Borders");
            if (!string.IsNullOrEmpty(attr))
            {
                table.Borders = (TableBorders)this.tableBorderConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("CellPadding");
            if (!string.IsNullOrEmpty(attr))
            {
                // CellPadding goes through ParsePadding, which accepts both the markup-extension
                // form and the plain comma-separated form.
                table.CellPadding = ParsePadding(attr, this.paddingConverter);
            }

            attr = reader.GetAttribute("CellSpacing");
            if (!string.IsNullOrEmpty(attr))
            {
                table.CellSpacing = double.Parse(attr, CultureInfo.InvariantCulture);
            }

            attr = reader.GetAttribute("LayoutMode");
            if (!string.IsNullOrEmpty(attr))
            {
                table.LayoutMode = (TableLayoutMode)Enum.Parse(typeof(TableLayoutMode), attr);
            }

            attr = reader.GetAttribute("GridColumnWidthsSerializationInfo");
            if (!string.IsNullOrEmpty(attr))
            {
                table.GridColumnWidthsSerializationInfo = (TableGridColumnWidthsSerializationInfo)this.tableGridWidthsConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("PreferredWidth");
            if (!string.IsNullOrEmpty(attr))
            {
                table.PreferredWidth = (TableWidthUnit)this.unitConverter.ConvertFromInvariantString(attr);
            }

            // If the parent is not a BlockContainerBase, the table is neither attached nor
            // registered.
            BlockContainerBase blockContainer = parents[reader.Depth] as BlockContainerBase;
            if (blockContainer != null)
            {
                blockContainer.Blocks.Add(table);
                parents[reader.Depth + 1] = table;
            }
        }

        private void ReadListStyles(XmlReader reader, Dictionary<int, object> parents)
        {
        }

        /// <summary>
        /// Handles the children of the document root: the Lists and ListStyles property elements,
        /// and sections. Any other element is skipped with its subtree.
        /// </summary>
        private static void ReadSection(XmlReader reader, Dictionary<int, object> parents)
        {
            // A string marker, not an object, is registered, so Load's string branch handles the
            // list entries below it.
            if (reader.Name == "t:RadDocument.Lists")
            {
                parents[reader.Depth + 1] = "Lists";
                return;
            }

            if (reader.Name == "t:RadDocument.ListStyles")
            {
                parents[reader.Depth + 1] = "ListStyles";
                return;
            }

            // Only t:Section elements create content.
            if (reader.Name != "t:Section")
            {
                reader.Skip();
                return;
            }

            Section section = new Section();
            ((RadDocument)parents[reader.Depth]).Sections.Add(section);
            // Registering the section routes its paragraphs and tables to ReadBlock.
            parents[reader.Depth + 1] = section;
        }

        /// <summary>
        /// Builds the inline, or the paragraph's list-item data, named by the current element and
        /// appends it to the paragraph registered at this depth.
        /// </summary>
        private void ReadInline(XmlReader reader, Dictionary<int, object> parents)
        {
            // Any element not in this list is skipped together with its subtree, so unknown inline
            // types leave no trace.
            if (reader.Name != "t:Span" &&
                reader.Name != "t:Break" &&
                reader.Name != "t:ImageInline" &&
                reader.Name != "t:HyperlinkRangeStart" &&
                reader.Name != "t:HyperlinkRangeEnd" &&
                reader.Name != "t:Paragraph.ListItemSerializationData" &&
                reader.Name != "t:BookmarkRangeStart" &&
                reader.Name != "t:BookmarkRangeEnd")
            {
                reader.Skip();
                return;
            }

            if (reader.Name == "t:Break")
            {
                string breakType = reader.GetAttribute("BreakType");
                // A missing BreakType attribute means a line break; otherwise the name is parsed
                // as a BreakType value.
                Break lineBreak = new Break(string.IsNullOrEmpty(breakType) ? BreakType.LineBreak : (BreakType)Enum.Parse(typeof(BreakType), breakType));
                ((Paragraph)parents[reader.Depth]).Inlines.Add(lineBreak);
                return;
            }

            // A range start registers itself one level down, so a child element can supply
            // hyperlink info through Load.
            if (reader.Name == "t:HyperlinkRangeStart")
            {
                HyperlinkRangeStart start = new HyperlinkRangeStart();
                string attr = reader.GetAttribute("AnnotationID");
                if (attr != null)
                {
                    start.AnnotationID = (int)this.int32Converter.ConvertFromInvariantString(attr);
                }

                HyperlinkInfo hyperlinkInfo = new HyperlinkInfo();
                attr = reader.GetAttribute("NavigateUri");
                if (attr != null)
                {
                    hyperlinkInfo.NavigateUri = attr;
                }

                attr = reader.GetAttribute("Target");
                if (attr != null)
                {
                    hyperlinkInfo.Target = (HyperlinkTargets)Enum.Parse(typeof(HyperlinkTargets), attr);
                }

                attr = reader.GetAttribute("IsAnchor");
                if (attr != null)
                {
                    // Convert.ToBoolean accepts "True" or "False" in any letter case and throws on
                    // other text.
                    hyperlinkInfo.IsAnchor = Convert.ToBoolean(attr);
                }

                start.HyperlinkInfo = hyperlinkInfo;

                ((Paragraph)parents[reader.Depth]).Inlines.Add(start);
                // The start registered here is the object Load's HyperlinkRangeStart branch
                // updates from the child element.
                parents[reader.Depth + 1] = start;
            }
            if (reader.Name == "t:HyperlinkRangeEnd")
            {
                HyperlinkRangeEnd end = new HyperlinkRangeEnd();
                string attr = reader.GetAttribute("AnnotationID");
                if (attr != null)
                {
                    end.AnnotationID = (int)this.int32Converter.ConvertFromInvariantString(attr);
                }
                ((Paragraph)parents[reader.Depth]).Inlines.Add(end);
            }
            if (reader.Name == "t:BookmarkRangeStart")
            {
                BookmarkRangeStart start = new BookmarkRangeStart();
                string attr = reader.GetAttribute("AnnotationID");
                if (attr != null)
                {
                    start.AnnotationID = (int)this.int32Converter.ConvertFromInvariantString(attr);
                }

                // The bookmark name is taken as is and is null when the attribute is missing.
                start.Name = reader.GetAttribute("Name");

                ((Paragraph)parents[reader.Depth]).Inlines.Add(start);
            }
            if (reader.Name == "t:BookmarkRangeEnd")
            {
                BookmarkRangeEnd end = new BookmarkRangeEnd();
                string attr = reader.GetAttribute("AnnotationID");
                if (attr != null)
                {
                    end.AnnotationID = (int)this.int32Converter.ConvertFromInvariantString(attr);
                }
                ((Paragraph)parents[reader.Depth]).Inlines.Add(end);
            }
            else if (reader.Name == "t:Paragraph.ListItemSerializationData")
            {
                // The list-item data is attached to the paragraph and registered, so its child
                // element's ListID and ListLevel are read in Load.
                ListItemSerializationData listItemSerializationData = new ListItemSerializationData();
                ((Paragraph)parents[reader.Depth]).ListItemSerializationData = listItemSerializationData;
                parents[reader.Depth + 1] = listItemSerializationData;
            }
            else if (reader.Name == "t:Span")
            {
                Span span = new Span();
                string attr = reader.GetAttribute("Text");
                if (attr != null)
                {
                    // As with list level text, a leading "{}" escape is dropped from the span
                    // text.
                    span.Text = attr.StartsWith("{}") ? attr.Substring(2) : attr;
                }

                attr = reader.GetAttribute("FontFamily");
                if (attr != null)
                {
                    span.FontFamily = new FontFamily(attr);
                }

                // The exporter writes FontWeight as Bold/Normal and FontStyle as Italic/Normal. Each is
                // read into its own property; Enum.Parse of FontWeight into FontStyle threw, since
                // FontStyle is a struct, so no bold span could be read back.
                attr = reader.GetAttribute("FontWeight");
                if (attr != null)
                {
                    span.FontWeight = string.Equals(attr, "Bold", StringComparison.OrdinalIgnoreCase) ? FontWeights.Bold : FontWeights.Normal;
                }

                attr = reader.GetAttribute("FontStyle");
                if (attr != null)
                {
                    span.FontStyle = string.Equals(attr, "Italic", StringComparison.OrdinalIgnoreCase) ? FontStyles.Italic : FontStyles.Normal;
                }

                attr = reader.GetAttribute("FontSize");
                if (attr != null)
                {
                    // The font size is read with the invariant culture, so "10.5" parses the same
                    // under any system locale.
                    span.FontSize = (float)this.singleConverter.ConvertFromInvariantString(attr);
                }

                attr = reader.GetAttribute("ForeColor");
                if (attr != null)
                {
                    span.ForeColor = (Color)(System.Drawing.Color)this.colorConverter.ConvertFromInvariantString(attr);
                }

                attr = reader.GetAttribute("UnderlineColor");
                if (attr != null)
                {
                    span.UnderlineColor = (Color)(System.Drawing.Color)this.colorConverter.ConvertFromInvariantString(attr);
                }

                //this is kept for backwards compatibility.
                attr = reader.GetAttribute("UnderlineDecoration");

                // The strikethrough flag goes through the BooleanConverter, which accepts "True"
                // or "False".
                attr = reader.GetAttribute("Strikethrough");
                if (attr != null)
                {
                    span.Strikethrough = (bool)this.boolCoverter.ConvertFromInvariantString(attr);
                }

                ((Paragraph)parents[reader.Depth]).Inlines.Add(span);
            }
            else if (reader.Name == "t:ImageInline")
            {
                // Only the extension and the raw data string are read; other image attributes are
                // not applied here.
                ImageInline image = new ImageInline();

                string attr = reader.GetAttribute("Extension");
                if (attr != null)
                {
                    image.Extension = attr;
                }

                attr = reader.GetAttribute("RawData");
                if (attr != null)
                {
                    image.RawData = attr;
                }

                ((Paragraph)parents[reader.Depth]).Inlines.Add(image);
            }
        }

        /// <summary>
        /// Builds a Paragraph from the attributes of a t:Paragraph element, appends it to the
        /// section or cell, and registers it as the parent of its inlines.
        /// </summary>
        private void ReadParagraph(XmlReader reader, Dictionary<int, object> parents)
        {
            if (reader.Name != "t:Paragraph")
            {
                throw new InvalidOperationException("invalid file format");
            }

            Paragraph paragraph = new Paragraph();
            // Numeric attributes go through the SingleConverter with the invariant culture and are
            // stored as float values.
            string attr = reader.GetAttribute("FontSize");
            if (attr != null)
            {
                paragraph.FontSize = (float)this.singleConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("LineSpacing");
            if (attr != null)
            {
                paragraph.LineSpacing = (float)this.singleConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("SpacingBefore");
            if (attr != null)
            {
                paragraph.SpacingBefore = (float)this.singleConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("SpacingAfter");
            if (attr != null)
            {
                paragraph.SpacingAfter = (float)this.singleConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("Background");
            if (attr != null)
            {
                paragraph.Background = (Color)(System.Drawing.Color)this.colorConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("LeftIndent");
            if (attr != null)
            {
                paragraph.LeftIndent = (float)this.singleConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("LineSpacingType");
            if (attr != null)
            {
                paragraph.LineSpacingType = (LineSpacingType)Enum.Parse(typeof(LineSpacingType), attr);
            }

            attr = reader.GetAttribute("RightIndent");
            if (attr != null)
            {
                paragraph.RightIndent = (float)this.singleConverter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("TextAlignment");
            if (attr != null)
            {
                paragraph.TextAlignment = (RadTextAlignment)Enum.Parse(typeof(RadTextAlignment), attr);
            }

            attr = reader.GetAttribute("ListId");
            if (attr != null)
            {
                paragraph.ListId = (int)this.int32Converter.ConvertFromInvariantString(attr);
            }

            attr = reader.GetAttribute("ListLevel");
            if (attr != null)
            {
                paragraph.ListLevel = (int)this.int32Converter.ConvertFromInvariantString(attr);
            }

            ((BlockContainerBase)parents[reader.Depth]).Blocks.Add(paragraph);
            // Registering the paragraph routes its spans, breaks and annotation markers to
            // ReadInline.
            parents[reader.Depth + 1] = paragraph;
        }

        /// <summary>
        /// Looks up XamlReader.Parse and XamlReader.Load once and caches them. It returns true only
        /// when both are present, which selects the WPF import path.
        /// </summary>
        private static bool TryLoadXamlReaderMethods()
        {
            // The lookup is repeated on every call while either method is still null, so a failed
            // load is retried each time.
            if (XamlFormatProvider.parseMethod == null || XamlFormatProvider.loadMethod == null)
            {
                try
                {
                    // The version number and public key token seems to be the same for Silverlight and XBAP applications.
                    // If in future versions there are changes, we should consider building a separate "Silverlight" and "Full-trust" version
                    // of the RTE assemblies.
                    Assembly wpfMarkupAssembly = Assembly.Load(new AssemblyName("PresentationFramework, Version=4.0.0.0, Culture=neutral, PublicKeyToken=31bf3856ad364e35"));
                    Type markupXamlReader = wpfMarkupAssembly.GetType("System.Windows.Markup.XamlReader");
                    // Both overloads are found by exact parameter types: Parse takes a string and
                    // Load takes a Stream.
                    XamlFormatProvider.parseMethod = markupXamlReader.GetMethod("Parse", new Type[] { typeof(string) });
                    XamlFormatProvider.loadMethod = markupXamlReader.GetMethod("Load", new Type[] { typeof(Stream) });
                }
                catch
                {
                }
            }

            // Any failure while loading, including a missing assembly, is swallowed above, leaving
            // the methods null and this check false.
            if (XamlFormatProvider.parseMethod != null && XamlFormatProvider.loadMethod != null)
            {
                return true;
            }

            return false;
        }
    }
}
