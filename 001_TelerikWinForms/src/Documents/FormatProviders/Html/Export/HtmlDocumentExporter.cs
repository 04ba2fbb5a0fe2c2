/*
 * Converts a RadDocument into XHTML through an XmlWriter, either as a full html document with head
 * and body or as a fragment holding a style block and body content. Each export first resets the
 * class dictionaries. FillStyles then computes CSS for repository styles and, in class mode, for
 * every paragraph, span, table, row and cell, so ExportStyles can write the collected rules before
 * any body markup refers to them. Body export walks sections, then blocks, opening and closing
 * list tags as list levels change, and descends into paragraphs, inlines and table cells,
 * recursing through ExportBlockContainer for cell content. Hyperlinks and bookmarks share one
 * open-annotation field that carries an a element across paragraph boundaries by closing and
 * reopening it.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.Imaging;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.FloatingBlocks;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using System.IO;
using System.Linq;
using System.Xml;
using System.Text.RegularExpressions;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Export
{
    /// <summary>
    /// One instance keeps per-export state in its fields (writer, document, class dictionaries,
    /// open annotation), so two exports must not run on the same instance at the same time.
    /// </summary>
    internal class HtmlDocumentExporter
    {
        /// <summary>
        /// The pattern is not anchored, so it matches "Heading" plus a digit from 1 to 6 anywhere
        /// in a style name. GetHtmlHeadingTag then takes the name's last character as the level,
        /// turning "Heading3" into h3.
        /// </summary>
        Regex headingStyleNameRegex = new Regex("Heading[1-6]");

        /// <summary>
        /// Document being exported. Each internal export method sets it right after
        /// InitializeExport, and FillStyles, ExportBodyContent and ExportResetCss read it.
        /// </summary>
        RadDocument document;

        /// <summary>
        /// Exposes the current writer to helpers that are handed this exporter, such as
        /// CodeBlockExporter. It is replaced on every export and is null before the first one.
        /// </summary>
        public HtmlWriter Writer
        {
            get
            {
                return this.writer;
            }
        }

        HtmlWriter writer;

        public HtmlExportSettings Settings { get; private set; }

        /// <summary>
        /// Maps a class name to its CSS declaration text. The RegisterStyle overloads fill it, and
        /// ExportStyles writes one rule per entry, prefixing each key with a dot.
        /// </summary>
        Dictionary<string, string> CssClasses;
        /// <summary>
        /// Maps an element to the class it was given in class mode. The table, row and cell getters
        /// index it directly, so FillStyles must have registered every table, row and cell before
        /// the body is written.
        /// </summary>
        Dictionary<DocumentElement, string> DocumentElementClasses;
        /// <summary>
        /// Maps a generated class name (prefix plus hex hash) to the name returned by the
        /// CssClassExporting handler, so the event runs only once per generated name.
        /// </summary>
        Dictionary<string, string> DocumentElementClassesRenamed;
        /// <summary>
        /// Maps a repository style to its CSS class name. GetClassesForStyle reads it to build the
        /// class list of elements that use the style or styles derived from it.
        /// </summary>
        Dictionary<Telerik.WinForms.Documents.Model.Styles.StyleDefinition, string> StyleDefinitionClasses;
        /// <summary>
        /// The hyperlink or bookmark whose a element is open, or null. At most one is open at a
        /// time. It stays set past the end of a paragraph so the next paragraph can reopen the same
        /// link.
        /// </summary>
        AnnotationRangeStart currentlyOpenedAnnotation = null;

        public HtmlDocumentExporter(HtmlExportSettings settings)
        {
            this.Settings = settings;
        }

        public void Export(RadDocument document, Stream output)
        {
            // When the settings ask for empty output on an empty document, the method returns
            // before anything is written, and the stream is left as it was.
            if (Settings.ExportEmptyDocumentAsEmptyString && document.IsEmpty)
            {
                return;
            }

            // Layout must exist before writing, because paragraph and span content is read from
            // layout boxes, such as the Enter symbol box and the tab boxes.
            document.EnsureDocumentMeasuredAndArranged();
            DocumentExportLevel exportLevel = this.Settings.DocumentExportLevel;
            switch (exportLevel)
            {
                case DocumentExportLevel.Document:
                    this.ExportDocumentInternal(document, output);
                    break;
                case DocumentExportLevel.Fragment:
                    this.ExportFragmentInternal(document, output);
                    break;
                // Any export level other than Document or Fragment throws before any output is
                // written.
                default:
                    throw new NotImplementedException();
            }
        }

        /// <summary>
        /// Writes the style block followed by body content, with no html, head or body wrapper.
        /// Fragment conformance lets the XmlWriter accept several top-level elements, such as a
        /// style element followed by many p elements.
        /// </summary>
        private void ExportFragmentInternal(RadDocument document, Stream output)
        {
            this.InitializeExport();
            this.document = document;

            XmlWriterSettings xmlSettings = this.CreateDefaultXmlWriterSettings();
            xmlSettings.ConformanceLevel = ConformanceLevel.Fragment;

            using (XmlWriter xmlWriter = XmlWriter.Create(output, xmlSettings))
            {
                this.writer = new HtmlWriter(xmlWriter);
                // FillStyles must run before ExportStyles, which writes the CssClasses it fills,
                // and before body export, whose style getters look up the element classes it
                // registers.
                this.FillStyles();
                this.ExportStyles();
                this.ExportBodyContent();

                // Flushing before the using block disposes the writer pushes buffered output into
                // the stream. The stream is left open for the caller, since CloseOutput is not
                // set.
                xmlWriter.Flush();
            }
        }

        /// <summary>
        /// Produces a complete document: an html element in the XHTML namespace that holds a head
        /// with meta, title and styles, and then the body.
        /// </summary>
        private void ExportDocumentInternal(RadDocument document, Stream output)
        {
            this.InitializeExport();
            this.document = document;

            XmlWriterSettings xmlSettings = this.CreateDefaultXmlWriterSettings();
            xmlSettings.ConformanceLevel = ConformanceLevel.Document;

            using (XmlWriter xmlWriter = XmlWriter.Create(output, xmlSettings))
            {
                this.writer = new HtmlWriter(xmlWriter);

                this.writer.WriteStartDocument();

                // Styles are collected before html starts, because ExportHead writes the style
                // block from what FillStyles fills.
                this.FillStyles();

                this.writer.StartTag("html", "http://www.w3.org/1999/xhtml");
                // The finally writes the html end tag even when head or body export throws, before
                // the exception leaves the using block.
                try
                {
                    this.ExportHead();
                    this.ExportBody();
                }
                finally
                {
                    this.writer.EndTag();
                }

                xmlWriter.Flush();
            }
        }

        /// <summary>
        /// Fresh dictionaries on each export keep class names and rules from an earlier export on
        /// this instance out of the new output. It also keeps the Add calls in the RegisterStyle
        /// overloads from hitting keys left over from an earlier export.
        /// </summary>
        void InitializeExport()
        {
            this.CssClasses = new Dictionary<string, string>();
            this.DocumentElementClasses = new Dictionary<Telerik.WinForms.Documents.Model.DocumentElement, string>();
            this.StyleDefinitionClasses = new Dictionary<Telerik.WinForms.Documents.Model.Styles.StyleDefinition, string>();
            this.DocumentElementClassesRenamed = new Dictionary<string, string>();
        }

        /// <summary>
        /// No XML declaration, no indentation and no newline rewriting, so text and whitespace go
        /// out exactly as given. CheckCharacters makes the writer throw on characters that are not
        /// legal in XML instead of writing them. UTF8 matches the charset that ExportHead declares
        /// in its meta tag.
        /// </summary>
        XmlWriterSettings CreateDefaultXmlWriterSettings()
        {
            XmlWriterSettings xmlWriterSettings = new XmlWriterSettings();
            xmlWriterSettings.CheckCharacters = true;
            xmlWriterSettings.Encoding = Encoding.UTF8;
            xmlWriterSettings.Indent = false;
            xmlWriterSettings.NamespaceHandling = NamespaceHandling.OmitDuplicates;
            xmlWriterSettings.NewLineHandling = NewLineHandling.None;
            xmlWriterSettings.NewLineOnAttributes = false;
            xmlWriterSettings.OmitXmlDeclaration = true;

            return xmlWriterSettings;
        }

        /// <summary>
        /// Writes the content-type meta tag, a title that falls back to "Untitled" when the setting
        /// is null, and the style block, all inside head. The finally closes head even if writing
        /// styles throws.
        /// </summary>
        private void ExportHead()
        {
            this.writer.StartTag("head");
            try
            {
                this.writer.StartTag("meta");
                this.writer.AddAttribute("http-equiv", "Content-Type");
                this.writer.AddAttribute("content", "text/html; charset=utf-8");
                this.writer.EndTag();

                this.writer.StartTag("title");
                this.writer.WriteValue(this.Settings.Title ?? "Untitled");
                this.writer.EndTagNoSelfClose();

                this.ExportStyles();
            }
            finally
            {
                this.writer.EndTag();
            }
        }

        /// <summary>
        /// The finally closes body even when content export throws partway.
        /// </summary>
        private void ExportBody()
        {
            this.writer.StartTag("body");
            try
            {
                this.ExportBodyContent();
            }
            finally
            {
                this.writer.EndTag();
            }
        }

        /// <summary>
        /// Sections are written one after another with no wrapping element, so section boundaries
        /// leave no trace in the HTML.
        /// </summary>
        private void ExportBodyContent()
        {
            foreach (Section section in document.Sections)
            {
                this.ExportBlockContainer(section);
            }
        }

        /// <summary>
        /// Writes the blocks of a section or a table cell in order. Runs of list paragraphs are
        /// grouped: currentDocumentList and currentListLevel track which list tags are open, and
        /// each list paragraph becomes one li inside them. A non-list paragraph, a table, a switch
        /// to another list or the end of the container closes all open list tags first. Tables with
        /// fixed structure go to CodeBlockExporter, and other tables recurse back here for each
        /// cell.
        /// </summary>
        private void ExportBlockContainer(IBlockContainer blockContainer)
        {
            DocumentList currentDocumentList = null;
            int currentListLevel = -1;
            Paragraph paragraph = null;

            // Closes every open list level by targeting level -1, then resets the tracking state.
            // It does nothing when no list is open. The paragraph argument is only read when
            // levels are opened, so passing whatever block is current is enough here.
            Action FlushList = () =>
            {
                if (currentDocumentList != null)
                {
                    this.MatchListLevelWithTags(currentDocumentList, paragraph, currentListLevel, -1);
                    currentDocumentList = null;
                    currentListLevel = -1;
                }
            };

            foreach (Block block in blockContainer.Blocks)
            {
                paragraph = block as Paragraph;
                if (paragraph != null)
                {
                    if (paragraph.IsInList)
                    {
                        // A paragraph from a different list ends the current list. All of its
                        // levels are closed, so the new list opens its tags starting from level 0.
                        if (paragraph.ListId != -1 && GetDocumentListForParagraph(paragraph) != currentDocumentList)
                        {
                            FlushList();
                        }

                        currentDocumentList = this.GetDocumentListForParagraph(paragraph);
                        // Opens or closes list tags until this paragraph's level is reached.
                        // Example: moving from level 0 to level 2 opens tags for levels 1 and 2,
                        // and moving back from 2 to 0 closes two tags.
                        this.MatchListLevelWithTags(currentDocumentList, paragraph, currentListLevel, paragraph.ListLevel);
                        currentListLevel = paragraph.ListLevel;

                        // The li gets its item number as value, then the paragraph's class and
                        // style, then the paragraph content. It is closed right away, so between
                        // items only the list tags stay open.
                        this.writer.StartTag("li");
                        if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, "li", "value"))
                        {
                            this.writer.AddAttribute("value", this.GetDocumentListForParagraph(paragraph).GetListItemIndex(paragraph).ToString());
                        }

                        this.AddStyleForParagraph(paragraph);
                        this.ExportParagraph(paragraph, true);
                        this.writer.EndTag();
                    }
                    else
                    {
                        FlushList();

                        this.ExportParagraph(paragraph, false);
                    }
                }
                else
                {
                    FlushList();

                    Table table = block as Table;
                    if (table != null)
                    {
                        // Tables with fixed structure are written by CodeBlockExporter instead of
                        // as a plain table.
                        if (table.HasFixedStructure)
                        {
                            new CodeBlockExporter(this).Export(table);
                        }
                        else
                        {
                            this.ExportTable((Table)block);
                        }
                    }
                    else
                    {
                        // Any block that is neither a paragraph nor a table aborts the whole
                        // export.
                        throw new NotSupportedException();
                    }
                }
            }

            // Closes a list that runs to the end of the container, so a section or table cell
            // never leaves list tags open for the markup that follows.
            FlushList();
        }

        /// <summary>
        /// Looks the list up by ListId in the root document's list manager. It returns null when
        /// ListId is -1.
        /// </summary>
        DocumentList GetDocumentListForParagraph(Paragraph p)
        {
            RadDocument rootDocument = p.GetRootDocument();
            if (p != null && p.ListId != -1)
            {
                return rootDocument.ListManager.GetDocumentListById(p.ListId);
            }

            return null;
        }

        /// <summary>
        /// Moves the open list tags from currentLevel to targetLevel. Going deeper, it opens one ol
        /// or ul per level, taking the tag from that level's numbering format in the list's actual
        /// style, and adds a start number and a list-style-type. Going shallower, or staying at the
        /// same level, it only closes tags, and targetLevel -1 closes them all. Example:
        /// currentLevel -1 and targetLevel 1 opens levels 0 and then 1.
        /// </summary>
        void MatchListLevelWithTags(DocumentList documentList, Paragraph paragraph, int currentLevel, int targetLevel)
        {
            if (currentLevel < targetLevel)
            {
                DocumentList currentList = documentList;
                // Holds this paragraph's item index on every level. Indexing it with the
                // just-incremented level gives the start number for the tag being opened, so with
                // targetLevel 1 the level 1 tag starts at list[1].
                int[] list = documentList.GetListItemIndexOnAllLevels(paragraph);

                while (currentLevel < targetLevel)
                {
                    currentLevel++;
                    ListLevelStyle level = currentList.ActualStyle.Levels[currentLevel];
                    string tagName = HtmlHelper.ListNumberingFormatToTag(level.NumberingFormat);
                    this.writer.StartTag(tagName);
                    // Only ordered lists get a start attribute, and only when the settings do not
                    // forbid it for the tag.
                    if (tagName == "ol" && !HtmlHelper.IsPropertyForbiddenForExport(this.Settings, tagName, "start"))
                    {
                        this.writer.AddAttribute("start", list[currentLevel].ToString());
                    }

                    if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, tagName, "list-style-type"))
                    {
                        // The forbidden check is keyed on list-style-type, so when that property
                        // is forbidden the whole style attribute of the list tag is left out.
                        this.writer.AddAttribute("style", "list-style-type:" + HtmlHelper.ListNumberingFormatToString(level.NumberingFormat));
                    }
                }
            }
            else
            {
                // Closing reads no list or paragraph data. It makes one EndTag call for each level
                // dropped.
                while (currentLevel > targetLevel)
                {
                    this.writer.EndTag();
                    currentLevel--;
                }
            }
        }

        /// <summary>
        /// Writes up to two attributes: class, from repository and local classes, and style, from
        /// inline properties. Each is skipped when its content is empty.
        /// </summary>
        internal void AddStyleForParagraph(Paragraph paragraph)
        {
            ExportStyle exportStyle = this.GetExportClassStyling(paragraph);
            this.WriteExportStyle(exportStyle);
            ExportStyle inlineStyle = this.GetExportInlineStyling(paragraph);
            this.WriteExportStyle(inlineStyle);
        }

        /// <summary>
        /// Builds the class list: repository classes for the paragraph's style chain, each followed
        /// by a space, then the paragraph's own registered class when in class mode. Example:
        /// "Normal Heading1 " plus "p_1A2B" gives "Normal Heading1 p_1A2B". Paragraphs with no
        /// local CSS were never registered, which is why ContainsKey is checked before the lookup.
        /// </summary>
        internal ExportStyle GetExportClassStyling(Paragraph paragraph)
        {
            ExportStyle exportStyle = new ExportStyle();
            string className = string.Empty;
            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses)
            {
                className = this.GetClassesForElement(paragraph);
            }
            if (this.Settings.StylesExportMode == StylesExportMode.Class && this.DocumentElementClasses.ContainsKey(paragraph))
            {
                className += DocumentElementClasses[paragraph];
            }

            if (!string.IsNullOrEmpty(className))
            {
                exportStyle.StyleType = ExportStyleTypes.Class;
                exportStyle.Content = className;
            }

            return exportStyle;
        }

        /// <summary>
        /// Produces content only in inline mode. checkLocalValueSource is true exactly when
        /// repository styles are exported as classes, and it is passed to HtmlHelper with each
        /// property check.
        /// </summary>
        internal ExportStyle GetExportInlineStyling(Paragraph paragraph)
        {
            ExportStyle exportStyle = new ExportStyle();
            if (this.Settings.StylesExportMode == StylesExportMode.Inline)
            {
                if (paragraph.ParagraphProperties != null)
                {
                    bool checkLocalValueSource = this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses;
                    string style = this.GetStyleForParagraph(paragraph.ParagraphProperties, checkLocalValueSource, paragraph.IsInList);
                    if (!string.IsNullOrEmpty(style))
                    {
                        exportStyle.StyleType = ExportStyleTypes.Style;
                        exportStyle.Content = style;
                    }
                }
            }

            return exportStyle;
        }

        /// <summary>
        /// Combines class and inline styling into one ExportStyle. In class mode the local class
        /// joins the repository classes. In inline mode the style string is built, but a non-empty
        /// class list assigned at the end replaces it, so the result carries one attribute.
        /// AddStyleForParagraph writes the two parts separately instead.
        /// </summary>
        internal ExportStyle GetExportStyleForParagraph(Paragraph p)
        {
            ExportStyle exportStyle = new ExportStyle();
            string className = string.Empty;
            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses)
            {
                className = this.GetClassesForElement(p);
            }

            if (this.Settings.StylesExportMode == StylesExportMode.Class && this.DocumentElementClasses.ContainsKey(p))
            {
                className += DocumentElementClasses[p];
            }
            else if (this.Settings.StylesExportMode == StylesExportMode.Inline)
            {
                ParagraphProperties parProps = p.Properties as ParagraphProperties;

                if (parProps != null)
                {
                    bool checkLocalValueSource = this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses;
                    string style = this.GetStyleForParagraph(parProps, checkLocalValueSource, p.IsInList);
                    if (!string.IsNullOrEmpty(style))
                    {
                        exportStyle.StyleType = ExportStyleTypes.Style;
                        exportStyle.Content = style;
                    }
                }
            }

            if (!string.IsNullOrEmpty(className))
            {
                exportStyle.StyleType = ExportStyleTypes.Class;
                exportStyle.Content = className;
            }

            return exportStyle;
        }

        /// <summary>
        /// Chooses the element: h1 to h6 for heading style names (even inside a list), p outside
        /// lists, and none for an ordinary list paragraph, whose content goes straight into the li.
        /// hasElement records whether an end tag is owed at the end.
        /// </summary>
        private void ExportParagraph(Paragraph paragraph, bool exportingList)
        {
            string htmlTag = "p";
            bool hasElement = false;

            if (this.headingStyleNameRegex.IsMatch(paragraph.StyleName))
            {
                htmlTag = this.GetHtmlHeadingTag(paragraph.StyleName);
                this.writer.StartTag(htmlTag);
                hasElement = true;
            }
            else if (!exportingList)
            {
                this.writer.StartTag(htmlTag);
                hasElement = true;
            }

            // When a list paragraph has no element of its own, the li start tag is still the open
            // one, so the dir attribute goes onto it. The forbidden check still uses the p key.
            if (paragraph.FlowDirection == FlowDirection.RightToLeft && !HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "dir"))
            {
                this.writer.AddAttribute("dir", "RTL");
            }

            // Outside lists, the paragraph's own classes and style go on its element. Inside a
            // list the li already carries them, so a heading element there gets only the classes
            // of character styles linked to its paragraph style chain.
            if (!exportingList)
            {
                this.AddStyleForParagraph(paragraph);
            }
            else if (hasElement)
            {
                string className = this.GetCharacterPartFromLinkedStyleClassesForElement(paragraph);
                ExportStyle exportStyle = new ExportStyle();
                exportStyle.Content = className;
                exportStyle.StyleType = ExportStyleTypes.Class;
                this.WriteExportStyle(exportStyle);
            }

            this.ExportParagraphContents(paragraph);

            if (hasElement)
            {
                this.writer.EndTag();
            }
        }

        /// <summary>
        /// Takes the last character of the style name as the heading level, so "Heading4" gives
        /// "h4". Callers test headingStyleNameRegex before calling it.
        /// </summary>
        private string GetHtmlHeadingTag(string styleName)
        {
            string valueStr = styleName.Substring(styleName.Length - 1);
            string tag = "h" + valueStr;

            return tag;
        }

        private void ExportParagraphContents(Paragraph paragraph)
        {
            // A paragraph whose first layout box is the Enter symbol is empty. It is written as a
            // span containing &nbsp; so the line keeps its height and its formatting.
            var formattingSymbol = paragraph.Children.First as FormattingSymbolLayoutBox;
            if (formattingSymbol != null && formattingSymbol.FormattingSymbol == FormattingSymbols.Enter)
            {
                var span = paragraph.Inlines.First as Span;
                ExportEmptySpan(span);
                return;
            }

            // An a element left open by the previous paragraph was closed when that paragraph
            // ended. It is reopened here so the link or bookmark continues inside this paragraph's
            // element.
            if (this.currentlyOpenedAnnotation != null)
            {
                this.ExportAnnotationStartTag(this.currentlyOpenedAnnotation);
            }

            // Floating images are written first, ahead of all inline content. ExportInline returns
            // early on them, so none is written twice.
            foreach (var inline in paragraph.Inlines)
            {
                FloatingImageBlock image = inline as FloatingImageBlock;
                if (image != null)
                {
                    this.ExportFloatingImageBlock(image);
                }
            }

            foreach (var inline in paragraph.Inlines)
            {
                this.ExportInline(paragraph, inline);
            }

            // Closes the annotation's a element before the paragraph's own end tag, which keeps
            // the nesting valid. The field stays set so that the next paragraph reopens it.
            if (this.currentlyOpenedAnnotation != null)
            {
                this.ExportAnnotationEndTag();
            }
        }

        internal void AddStyleForSpan(Span span)
        {
            ExportStyle exportStyle = this.GetExportStyleForSpan(span);
            this.WriteExportStyle(exportStyle);
        }

        /// <summary>
        /// Follows the same class-versus-inline rule as GetExportStyleForParagraph: the final
        /// assignment wins, so a non-empty class list replaces an inline style string.
        /// </summary>
        internal ExportStyle GetExportStyleForSpan(Span span)
        {
            ExportStyle exportStyle = new ExportStyle();
            string className = string.Empty;
            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses)
            {
                className = this.GetClassesForElement(span);
            }

            if (this.Settings.StylesExportMode == StylesExportMode.Class && this.DocumentElementClasses.ContainsKey(span))
            {
                className += this.DocumentElementClasses[span];
            }
            else if (this.Settings.StylesExportMode == StylesExportMode.Inline)
            {
                SpanProperties spanProps = span.Properties as SpanProperties;
                if (spanProps != null)
                {
                    bool checkLocalValueSource = this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses;
                    string style = this.GetStyleForSpan(spanProps, checkLocalValueSource);
                    if (!string.IsNullOrEmpty(style))
                    {
                        exportStyle.StyleType = ExportStyleTypes.Style;
                        exportStyle.Content = style;
                    }
                }
            }

            if (!string.IsNullOrEmpty(className))
            {
                exportStyle.StyleType = ExportStyleTypes.Class;
                exportStyle.Content = className;
            }

            return exportStyle;
        }

        /// <summary>
        /// Returns the space-separated repository classes for the element's style chain. It returns
        /// an empty string when repository styles are not exported as classes.
        /// </summary>
        private string GetClassesForElement(DocumentElement de)
        {
            StringBuilder sb = new StringBuilder();
            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses)
            {
                this.GetClassesForStyle(de.Style, sb);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Like GetClassesForElement, but keeps only the classes of linked styles. ExportParagraph
        /// uses it for heading elements inside list items.
        /// </summary>
        private string GetCharacterPartFromLinkedStyleClassesForElement(DocumentElement de)
        {
            StringBuilder sb = new StringBuilder();
            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses)
            {
                this.GetClassesForCharacterPartFromLinkedStyle(de.Style, sb);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Walks BasedOn first, so ancestor classes come before the style's own. For a paragraph
        /// style based on Normal it yields Normal's class, then its own class, then its linked
        /// style's class. Styles without a registered class add nothing, and every name added is
        /// followed by a space.
        /// </summary>
        private void GetClassesForStyle(StyleDefinition style, StringBuilder sb)
        {
            if (style != null)
            {
                this.GetClassesForStyle(style.BasedOn, sb);
                if (this.StyleDefinitionClasses.ContainsKey(style))
                {
                    sb.Append(this.StyleDefinitionClasses[style]);
                    sb.Append(" ");
                }

                if (style.LinkedStyle != null && style.Type == StyleType.Paragraph && this.StyleDefinitionClasses.ContainsKey(style.LinkedStyle))
                {
                    sb.Append(this.StyleDefinitionClasses[style.LinkedStyle]);
                    sb.Append(" ");
                }
            }
        }

        /// <summary>
        /// Uses the same recursion over BasedOn, but only the linked styles of paragraph styles add
        /// classes.
        /// </summary>
        private void GetClassesForCharacterPartFromLinkedStyle(StyleDefinition style, StringBuilder sb)
        {
            if (style != null)
            {
                this.GetClassesForCharacterPartFromLinkedStyle(style.BasedOn, sb);
                if (style.LinkedStyle != null && style.Type == StyleType.Paragraph && this.StyleDefinitionClasses.ContainsKey(style.LinkedStyle))
                {
                    sb.Append(this.StyleDefinitionClasses[style.LinkedStyle]);
                    sb.Append(" ");
                }
            }
        }

        /// <summary>
        /// Dispatches by runtime type. Comment, field, read-only and permission ranges write
        /// nothing. Floating image blocks are skipped because ExportParagraphContents has already
        /// written them. Any inline type not listed here is dropped without output.
        /// </summary>
        private void ExportInline(Paragraph paragraph, Inline inline)
        {
            if (inline is Span)
            {
                this.ExportSpan(paragraph, (Span)inline);
            }
            else if (inline is ImageInline)
            {
                this.ExportImageInline((ImageInline)inline);
            }
            else if (inline is InlineUIContainer)
            {
                this.ExportInlineUIContainer((InlineUIContainer)inline);
            }
            else if (inline is FloatingUIContainer)
            {
                this.ExportFloatingUIContainer((FloatingUIContainer)inline);
            }
            else if (inline is HyperlinkRangeStart)
            {
                this.ExportHyperlinkRangeStart((HyperlinkRangeStart)inline);
            }
            else if (inline is HyperlinkRangeEnd)
            {
                this.ExportHyperlinkRangeEnd();
            }
            else if (inline is BookmarkRangeStart)
            {
                this.ExportBookmarkRangeStart((BookmarkRangeStart)inline);
            }
            else if (inline is BookmarkRangeEnd)
            {
                this.ExportBookmarkRangeEnd();
            }
            else if (inline is CommentRangeStart)
            {
                return;
            }
            else if (inline is CommentRangeEnd)
            {
                return;
            }
            else if (inline is FloatingImageBlock)
            {
                return;
            }
            else if (inline is FieldRangeStart)
            {
                return;
            }
            else if (inline is FieldRangeEnd)
            {
                return;
            }
            else if (inline is ReadOnlyRangeStart)
            {
                return;
            }
            else if (inline is ReadOnlyRangeEnd)
            {
                return;
            }
            else if (inline is PermissionRangeStart)
            {
                return;
            }
            else if (inline is PermissionRangeEnd)
            {
                return;
            }
        }

        /// <summary>
        /// Nests the output as follows: sub or sup, then an optional span with class or style and
        /// dir, then strong or b, em or i, and u, then the text. The closing code must mirror the
        /// opening conditions exactly, because each end call closes one element; a condition that
        /// differs between the two halves leaves the nesting off by one.
        /// </summary>
        private void ExportSpan(Paragraph paragraph, Span span)
        {
            if (span.BaselineAlignment == BaselineAlignment.Subscript)
            {
                this.writer.StartTag("sub");
            }
            else if (span.BaselineAlignment == BaselineAlignment.Superscript)
            {
                this.writer.StartTag("sup");
            }

            ExportStyle exportSpanStyle = this.GetExportStyleForSpan(span);
            bool shouldExportSpanTag = this.ShouldExportSpanTag(span, exportSpanStyle, paragraph);
            if (shouldExportSpanTag)
            {
                this.writer.StartTag("span");
                this.WriteExportStyle(exportSpanStyle);


                // dir is written only when the paragraph is right to left: LTR for a left-to-right
                // span and RTL otherwise. A right-to-left span inside a left-to-right paragraph
                // gets no dir here.
                if (paragraph.FlowDirection != FlowDirection.LeftToRight || span.FlowDirection != FlowDirection.LeftToRight)
                {
                    if (paragraph.FlowDirection == FlowDirection.RightToLeft)
                    {
                        if (span.FlowDirection == FlowDirection.LeftToRight)
                        {
                            this.writer.AddAttribute("dir", "LTR");
                        }
                        else
                        {
                            this.writer.AddAttribute("dir", "RTL");
                        }
                    }
                }
            }

            try
            {
                // Bold becomes strong or b only when one of the two tag settings is on and
                // font-weight is not forbidden for span. Spans inside a paragraph that is exported
                // as an hN heading get no bold tag.
                if (this.Settings.ExportFontStylesAsTags || this.Settings.ExportBoldAsStrong)
                {
                    if (span.FontWeight == FontWeights.Bold && !this.IsInHtmlHeading(span) && !HtmlHelper.IsPropertyForbiddenForExport(this.Settings, "span", "font-weight"))
                    {
                        if (this.Settings.ExportBoldAsStrong)
                        {
                            this.writer.StartTag("strong");
                        }
                        else
                        {
                            this.writer.StartTag("b");
                        }
                    }
                }

                if (this.Settings.ExportFontStylesAsTags || this.Settings.ExportItalicAsEm)
                {
                    if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, "span", "font-style") && span.FontStyle == FontStyles.Italic)
                    {
                        if (this.Settings.ExportItalicAsEm)
                        {
                            this.writer.StartTag("em");
                        }
                        else
                        {
                            this.writer.StartTag("i");
                        }
                    }
                }

                if (this.Settings.ExportFontStylesAsTags && !HtmlHelper.IsPropertyForbiddenForExport(this.Settings, "span", "text-decoration") && span.Underline)
                {
                    this.writer.StartTag("u");
                }

                this.ExportSpanContent(span);

                // Repeats the three opening checks with the same conditions in a different order.
                // Each check that is true closes one of the formatting tags opened above.
                if (this.Settings.ExportFontStylesAsTags || this.Settings.ExportBoldAsStrong)
                {
                    if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, "span", "font-weight") && span.FontWeight == FontWeights.Bold && !this.IsInHtmlHeading(span))
                    {
                        this.writer.EndTagNoSelfClose();
                    }
                }

                if (this.Settings.ExportFontStylesAsTags || this.Settings.ExportItalicAsEm)
                {
                    if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, "span", "font-style") && span.FontStyle == FontStyles.Italic)
                    {
                        this.writer.EndTagNoSelfClose();
                    }
                }

                if (this.Settings.ExportFontStylesAsTags && !HtmlHelper.IsPropertyForbiddenForExport(this.Settings, "span", "text-decoration") && span.Underline)
                {
                    this.writer.EndTagNoSelfClose();
                }
            }
            finally
            {
                // Runs in finally, so the span and the sub or sup tags are closed even when
                // content export throws. The baseline check closes the sub or sup opened at the
                // top, and it pairs with that opening as long as every alignment other than Normal
                // is Subscript or Superscript.
                if (shouldExportSpanTag)
                {
                    this.writer.EndTagNoSelfClose();
                }

                if (span.BaselineAlignment != BaselineAlignment.Normal)
                {
                    this.writer.EndTagNoSelfClose();
                }
            }
        }

        /// <summary>
        /// A span element is needed when the settings always want one, when there is a class or
        /// style to carry, or when neither the paragraph nor the span is left to right. Otherwise
        /// the text and any formatting tags are written straight into the parent element.
        /// </summary>
        private bool ShouldExportSpanTag(Span span, ExportStyle exportSpanStyle, Paragraph paragraph)
        {
            if (this.Settings.SpanExportMode == SpanExportMode.AlwaysExport ||
                (exportSpanStyle.StyleType != null && !string.IsNullOrEmpty(exportSpanStyle.Content)) ||
                (paragraph.FlowDirection != FlowDirection.LeftToRight && span.FlowDirection != FlowDirection.LeftToRight))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Rebuilds the span's text from its layout boxes rather than from the span's own text.
        /// Spaces become plain spaces, tabs become runs of non-breaking spaces, line breaks become
        /// br, and Enter and page-break symbols are dropped. Text is buffered and flushed before
        /// each br, so text and breaks keep their order.
        /// </summary>
        internal void ExportSpanContent(Span span)
        {
            StringBuilder text = new StringBuilder();

            foreach (var element in span.GetAssociatedLayoutBoxes())
            {
                var box = (SpanLayoutBox)element;
                var symbolBox = box as FormattingSymbolLayoutBox;
                if (symbolBox != null)
                {
                    FormattingSymbols formattingSymbol = symbolBox.FormattingSymbol;
                    switch (formattingSymbol)
                    {
                        case FormattingSymbols.Space:
                            text.Append(" ");
                            break;
                        case FormattingSymbols.Enter:
                            break;
                        case FormattingSymbols.Tab:
                            string tabContent = this.GetTheTabContent(symbolBox);
                            text.Append(tabContent);
                            break;
                        case FormattingSymbols.LineBreak:
                            this.FlushSpanText(text);
                            this.writer.StartTag("br").EndTag();
                            break;
                        case FormattingSymbols.PageBreak:
                            break;
                        default:
                            break;
                    }

                    continue;
                }

                text.Append(box.Text);
            }

            this.FlushSpanText(text);
        }

        /// <summary>
        /// Turns a tab into a run of character 160 sized from a position. It counts tabs across the
        /// paragraph's spans to find this tab's index, then uses the tab stop with that index if
        /// one exists and the document's default tab width otherwise. The position is divided by 7
        /// and rounded up. Example: a tab stop at 50 gives ceil(50 / 7) = 8 characters. It returns
        /// empty when the box is not found among the spans.
        /// </summary>
        private string GetTheTabContent(FormattingSymbolLayoutBox formattingBox)
        {
            const int CHR_160_WIDTH = 7;
            Paragraph paragraph = formattingBox.AssociatedSpan.GetParentOfType<Paragraph>();
            int tabIndex = -1;

            foreach (Span span in paragraph.Inlines.Where(item => item is Span))
            {
                foreach (var box in span.GetAssociatedLayoutBoxes())
                {
                    FormattingSymbolLayoutBox currentFormattingBox = box as FormattingSymbolLayoutBox;

                    if (currentFormattingBox == null)
                    {
                        continue;
                    }

                    if (currentFormattingBox.IsTab)
                    {
                        tabIndex = tabIndex + 1;

                        if (currentFormattingBox == formattingBox)
                        {
                            // The nth tab in the paragraph uses the nth tab stop. Tabs past the
                            // last stop fall back to the default tab width.
                            double tabPosition = paragraph.GetRootDocument().DefaultTabWidth;

                            if (paragraph.TabStops.Count > tabIndex)
                            {
                                TabStop tabStop = paragraph.TabStops[tabIndex] as TabStop;
                                tabPosition = tabStop.Position;
                            }

                            int CHAR_160_PIXEL_WIDTH = CHR_160_WIDTH;
                            int tabCharCount = (int)Math.Ceiling(tabPosition / CHAR_160_PIXEL_WIDTH);

                            string tabSpaces = string.Empty;
                            for (int i = 0; i < tabCharCount; i++)
                            {
                                char chr160 = (char)160;
                                tabSpaces += chr160;
                            }

                            return tabSpaces;
                        }
                    }
                }
            }

            return string.Empty;
        }

        private void ExportEmptySpan(Span span)
        {
            this.writer.StartTag("span");
            try
            {
                this.AddStyleForSpan(span);
                // The entity is written raw, so it appears as &nbsp; and is not escaped again.
                this.writer.WriteRawValue("&nbsp;");
            }
            finally
            {
                this.writer.EndTag();
            }
        }

        /// <summary>
        /// Writes the buffered text, if there is any, and always clears the buffer so the next run
        /// starts empty.
        /// </summary>
        private void FlushSpanText(StringBuilder stringBuilder)
        {
            string textString = stringBuilder.ToString();
            if (!string.IsNullOrEmpty(textString))
            {
                this.writer.WriteSpanValue(textString);
            }

            stringBuilder.Clear();
        }

        /// <summary>
        /// True only when headings are exported as tags and the span's parent paragraph is a
        /// heading.
        /// </summary>
        private bool IsInHtmlHeading(Span span)
        {
            if (this.Settings.ExportHeadingsAsTags && span.Parent != null && (span.Parent as Paragraph).IsHeading)
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// The enum name, lowercased, becomes the attribute name, so Class gives class and Style
        /// gives style. Nothing is written when either the type or the content is missing.
        /// </summary>
        internal void WriteExportStyle(ExportStyle exportStyle)
        {
            if (exportStyle.StyleType != null && !string.IsNullOrEmpty(exportStyle.Content))
            {
                this.writer.AddAttribute(exportStyle.StyleType.ToString().ToLower(), exportStyle.Content);
            }
        }

        /// <summary>
        /// Reopens an annotation at the start of a paragraph. Only hyperlinks and bookmarks are
        /// handled; any other annotation kind writes no start tag here.
        /// </summary>
        private void ExportAnnotationStartTag(AnnotationRangeStart annotation)
        {
            HyperlinkRangeStart hyperlikeRangeStart = annotation as HyperlinkRangeStart;
            if (hyperlikeRangeStart != null)
            {
                this.ExportHyperlinkStartTag(hyperlikeRangeStart);
                return;
            }

            BookmarkRangeStart bookmarkRangeStart = annotation as BookmarkRangeStart;
            if (bookmarkRangeStart != null)
            {
                this.ExportBookmarkStartTag(bookmarkRangeStart);
                return;
            }
        }

        /// <summary>
        /// Closes the a element of the annotation that is open.
        /// </summary>
        private void ExportAnnotationEndTag()
        {
            this.writer.EndTagNoSelfClose();
        }

        /// <summary>
        /// Only one a element may be open at a time. An open hyperlink or bookmark is closed before
        /// the new one starts, so overlapping ranges come out as consecutive a elements.
        /// </summary>
        private void ExportHyperlinkRangeStart(HyperlinkRangeStart hyperlinkRangeStart)
        {
            if (this.currentlyOpenedAnnotation != null)
            {
                this.ExportAnnotationEndTag();
            }

            this.currentlyOpenedAnnotation = hyperlinkRangeStart;
            this.ExportHyperlinkStartTag(hyperlinkRangeStart);

        }

        /// <summary>
        /// Closes whichever annotation is open, whether hyperlink or bookmark. With none open it
        /// does nothing.
        /// </summary>
        private void ExportHyperlinkRangeEnd()
        {
            if (this.currentlyOpenedAnnotation != null)
            {
                this.currentlyOpenedAnnotation = null;
                this.ExportAnnotationEndTag();
            }
        }

        private void ExportBookmarkRangeStart(BookmarkRangeStart bookmarkRangeStart)
        {
            if (this.currentlyOpenedAnnotation != null)
            {
                this.ExportAnnotationEndTag();
            }

            this.currentlyOpenedAnnotation = bookmarkRangeStart;
            this.ExportBookmarkStartTag(bookmarkRangeStart);
        }

        private void ExportBookmarkRangeEnd()
        {
            if (this.currentlyOpenedAnnotation != null)
            {
                this.currentlyOpenedAnnotation = null;
                this.ExportAnnotationEndTag();
            }
        }

        /// <summary>
        /// A bookmark becomes a named anchor: an a element whose name attribute is the bookmark's
        /// name. Its content follows until the range ends or the paragraph closes it.
        /// </summary>
        private void ExportBookmarkStartTag(BookmarkRangeStart rangeStart)
        {
            this.writer.StartTag("a");
            this.writer.AddAttribute("name", rangeStart.Name);
        }

        /// <summary>
        /// Anchor links point within the page, as "#" plus the anchor name. Other links keep their
        /// URI as written and get target _self for the Self target and _blank for any other value.
        /// </summary>
        private void ExportHyperlinkStartTag(HyperlinkRangeStart rangeStart)
        {
            HyperlinkInfo hyperlinkInfo = rangeStart.HyperlinkInfo;
            this.writer.StartTag("a");

            if (hyperlinkInfo.IsAnchor)
            {
                this.writer.AddAttribute("href", "#" + hyperlinkInfo.NavigateUri);
            }
            else
            {
                this.writer.AddAttribute("href", hyperlinkInfo.NavigateUri);
                this.writer.AddAttribute("target", hyperlinkInfo.Target != HyperlinkTargets.Self ? "_blank" : "_self");
            }
        }

        /// <summary>
        /// Encodes the bitmap as PNG into memory, then wraps the bytes in a data URL.
        /// </summary>
        private string GetBase64Url(WriteableBitmap bitmap)
        {
            string result;
            using (MemoryStream m = new MemoryStream())
            {
                PngHelper.Encode(bitmap, m);
                result = this.GetBase64Url(m.ToArray(), "png");
            }
            return result;
        }

        /// <summary>
        /// Builds a data URL such as "data:image/png;base64,..." from the bytes and the lowercased
        /// extension. A null extension gives an empty format name, and null bytes give an empty
        /// payload.
        /// </summary>
        private string GetBase64Url(byte[] bytes, string extension)
        {
            string formatName = (extension ?? string.Empty).ToLower();
            string base64string = bytes == null ? string.Empty : Convert.ToBase64String(bytes);

            string result = String.Format("data:image/{0};base64,{1}", formatName, base64string);
            return result;
        }

        /// <summary>
        /// Turns the image bytes into a data URL using the image's extension, then forwards to the
        /// overload that takes src.
        /// </summary>
        private void ExportImage_Base64(ImageInline imageInline, byte[] bytes, string align, string style, bool exportSize = true)
        {
            this.ExportImage_Base64(imageInline, this.GetBase64Url(bytes, imageInline.Extension), align, style, exportSize);
        }

        /// <summary>
        /// Writes one img element: title and alt when set, width and height unless exportSize is
        /// false, then src, then align and style when given. Sizes use the invariant culture, so a
        /// value such as 12.5 keeps its dot in any locale.
        /// </summary>
        private void ExportImage_Base64(ImageInline imageInline, string src, string align, string style, bool exportSize = true)
        {
            this.writer.StartTag("img");

            if (!string.IsNullOrEmpty(imageInline.Title))
            {
                this.writer.AddAttribute("title", imageInline.Title);
            }

            if (!string.IsNullOrEmpty(imageInline.Alt))
            {
                this.writer.AddAttribute("alt", imageInline.Alt);
            }

            if (exportSize)
            {
                this.writer.AddAttribute("width", imageInline.Width.ToString(System.Globalization.CultureInfo.InvariantCulture));
                this.writer.AddAttribute("height", imageInline.Height.ToString(System.Globalization.CultureInfo.InvariantCulture));
            }

            this.writer.AddAttribute("src", src);

            if (!string.IsNullOrEmpty(align))
            {
                this.writer.AddAttribute("align", align);
            }

            if (!string.IsNullOrEmpty(style))
            {
                this.writer.AddAttribute("style", style);
            }

            this.writer.EndTag();
        }

        /// <summary>
        /// AutomaticInline is treated as Base64Encoded; every other mode passes through unchanged.
        /// </summary>
        private ImageExportMode ActualImageExportMode
        {
            get
            {
                if (this.Settings.ImageExportMode == ImageExportMode.AutomaticInline)
                {
                    return ImageExportMode.Base64Encoded;
                }
                else
                {
                    return this.Settings.ImageExportMode;
                }
            }
        }

        /// <summary>
        /// None and Placeholder write nothing. Both Base64 modes embed the bytes as a data URL and
        /// fall back to the URI when the image has no bytes. The event mode fills args with alt,
        /// title and a data URL and lets the handler change them. UriSource mode writes the URI
        /// only, and nothing when it is null.
        /// </summary>
        private void ExportImageInline(ImageInline imageInline)
        {
            ImageExportMode imageExportMode = this.ActualImageExportMode;
            switch (imageExportMode)
            {
                case ImageExportMode.None:
                    break;
                case ImageExportMode.Placeholder:
                    break;
                case ImageExportMode.Base64Encoded:
                case ImageExportMode.Base64EncodedSplit:
                    byte[] bytes = imageInline.GetBytes();
                    if (bytes.Length > 0)
                    {
                        this.ExportImage_Base64(imageInline, bytes, null, null);
                    }
                    else if (imageInline.UriSource != null)
                    {
                        this.ExportImage_Base64(imageInline, imageInline.UriSource.ToString(), null, null);
                    }
                    break;
                case ImageExportMode.ImageExportingEvent:
                    ImageExportingEventArgs args = new ImageExportingEventArgs(imageInline);
                    args.Alt = imageInline.Alt;
                    args.Title = imageInline.Title;
                    args.Src = this.GetBase64Url(imageInline.GetBytes(), imageInline.Extension);

                    if (this.ActualImageExportMode == ImageExportMode.ImageExportingEvent)
                    {
                        this.Settings.OnImageExporting(args);
                    }

                    // Alt and title from the args are written onto args.Image, which the handler
                    // may have replaced, so its edits reach the img tag.
                    args.Image.Alt = args.Alt;
                    args.Image.Title = args.Title;

                    this.ExportImage_Base64(args.Image, args.Src, null, null);
                    break;
                case ImageExportMode.UriSource:
                    if (imageInline.UriSource != null)
                    {
                        this.ExportImage_Base64(imageInline, imageInline.UriSource.ToString(), null, null);
                    }
                    break;
            }

        }

        /// <summary>
        /// Handles the same modes as ExportImageInline, with an align attribute added in the Base64
        /// and URI cases. Align is "right" for a floating image placed by right alignment, and
        /// "left" in every other case, including positions given as offsets.
        /// </summary>
        private void ExportFloatingImageBlock(FloatingImageBlock floatingImage)
        {
            string align = "left";
            if (floatingImage.HorizontalPosition.ValueType == PositionValueType.Alignment && floatingImage.HorizontalPosition.Alignment == RadHorizontalAlignment.Right)
            {
                align = "right";
            }

            ImageExportMode imageExportMode = this.ActualImageExportMode;

            switch (imageExportMode)
            {
                case ImageExportMode.None:
                    break;
                case ImageExportMode.Placeholder:
                    break;
                case ImageExportMode.Base64Encoded:
                case ImageExportMode.Base64EncodedSplit:
                    byte[] bytes = floatingImage.ImageInline.GetBytes();
                    if (bytes.Length > 0)
                    {
                        this.ExportImage_Base64(floatingImage.ImageInline, bytes, align, null);
                    }
                    else if (floatingImage.ImageInline.UriSource != null)
                    {
                        this.ExportImage_Base64(floatingImage.ImageInline, floatingImage.ImageInline.UriSource.ToString(), align, null);
                    }
                    break;
                case ImageExportMode.ImageExportingEvent:
                    ImageExportingEventArgs args = new ImageExportingEventArgs(floatingImage.ImageInline);
                    args.Alt = floatingImage.ImageInline.Alt;
                    args.Title = floatingImage.ImageInline.Title;
                    args.Src = this.GetBase64Url(floatingImage.ImageInline.GetBytes(), floatingImage.ImageInline.Extension);

                    if (this.ActualImageExportMode == ImageExportMode.ImageExportingEvent)
                    {
                        this.Settings.OnImageExporting(args);
                    }

                    args.Image.Alt = args.Alt;
                    args.Image.Title = args.Title;

                    this.ExportImage_Base64(args.Image, args.Src, null, null);
                    break;
                case ImageExportMode.UriSource:
                    if (floatingImage.ImageInline.UriSource != null)
                    {
                        this.ExportImage_Base64(floatingImage.ImageInline, floatingImage.ImageInline.UriSource.ToString(), align, null);
                    }
                    break;
            }
        }

        /// <summary>
        /// Raises the exporting event. Unless the handler asks to skip the element, its HtmlContent
        /// is written raw between a start marker comment and an end marker comment, and the start
        /// marker is followed by the handler's comment text.
        /// </summary>
        private void ExportInlineUIContainer(InlineUIContainer element)
        {
            InlineUIContainerExportingEventArgs args = new InlineUIContainerExportingEventArgs(element, string.Empty, string.Empty);
            this.Settings.OnInlineUIContainerExporting(args);

            if (args.SkipFromExport)
            {
                return;
            }

            this.writer.WriteComment(HtmlFormatProvider.INLINE_UI_CONTAINER_START_MARKER + args.CommentContent);
            this.writer.WriteRawValue(args.HtmlContent);
            this.writer.WriteComment(HtmlFormatProvider.INLINE_UI_CONTAINER_END_MARKER);
        }

        private void ExportFloatingUIContainer(FloatingUIContainer element)
        {
        }

        /// <summary>
        /// Collects every CSS rule before any output. Repository styles are registered in the order
        /// GetSortedTopologicallyStyles returns, skipping default-type styles and those marked not
        /// to serialize. In class mode, every paragraph and its inlines get local classes, and so
        /// do every table, row and cell. Grid indexes are recalculated first so that each cell's
        /// bottom can be compared with the table's.
        /// </summary>
        private void FillStyles()
        {
            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses)
            {
                foreach (Telerik.WinForms.Documents.Model.Styles.StyleDefinition style in document.StyleRepository.GetSortedTopologicallyStyles())
                {
                    if (style.Type != StyleType.Default && style.ShouldSerialize)
                    {
                        this.RegisterStyle(style);
                    }
                }
            }

            if (this.Settings.StylesExportMode == StylesExportMode.Class)
            {
                foreach (Paragraph p in document.EnumerateChildrenOfType<Paragraph>())
                {
                    this.RegisterStyle(p);

                    foreach (Inline inline in p.Inlines)
                    {
                        this.RegisterStyle(inline);
                    }
                }

                foreach (Table table in document.EnumerateChildrenOfType<Table>())
                {
                    table.RecalculateGridIndexes();
                    table.EnsureProperTableGridColumnsCount();
                    int gridBottomIndex = this.GetTableBottomGridIndex(table);
                    this.RegisterStyle(table);
                    foreach (TableRow row in table.Rows)
                    {
                        this.RegisterStyle(row);
                        foreach (TableCell cell in row.Cells)
                        {
                            // A cell is a bottom cell when its bottom grid index equals the
                            // table's. Example: in a three-row table, a cell in row 1 that spans 2
                            // rows has bottom 1 + 2 = 3, which is the table's bottom.
                            this.RegisterStyle(table, cell, this.GetTableCellBottom(cell) == gridBottomIndex);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The class definition is optional metadata followed by span, paragraph and table CSS, all
        /// read with checkLocalValueSource true. The CssClassExporting handler may rename the class
        /// or rewrite its definition. Both dictionaries use Add, so two styles that end up with the
        /// same class name throw.
        /// </summary>
        private void RegisterStyle(StyleDefinition style)
        {
            StringBuilder sb = new StringBuilder();
            if (this.Settings.ExportStyleMetadata)
            {
                sb.Append(this.GetStyleDefinitionCssMetadata(style));
            }

            sb.Append(this.GetStyleForSpan(style.SpanProperties, true));
            sb.Append(this.GetStyleForParagraph(style.ParagraphProperties, true, false));
            sb.Append(this.GetStyleForTable(style.TableProperties, true));

            CssClassExportingEventArgs args = new CssClassExportingEventArgs(style.Name, sb.ToString());
            this.Settings.OnCssClassExporting(args);

            this.StyleDefinitionClasses.Add(style, args.ClassName);
            this.CssClasses.Add(args.ClassName, args.ClassDefinition);
        }

        /// <summary>
        /// Writes the style type, the name, and the based-on and linked style names when set, as
        /// property-value pairs under the HtmlFormatProvider metadata keys. The caller places this
        /// ahead of the real CSS.
        /// </summary>
        private string GetStyleDefinitionCssMetadata(StyleDefinition style)
        {
            StringBuilder sb = new StringBuilder();
            AppendStyleValue(sb, HtmlFormatProvider.METADATA_CSS_STYLE_TYPE, ((StyleType)style.Type).ToString().ToLower());
            AppendStyleValue(sb, HtmlFormatProvider.METADATA_CSS_STYLE_NAME, style.Name);

            if (!string.IsNullOrEmpty(style.BasedOnName))
            {
                AppendStyleValue(sb, HtmlFormatProvider.METADATA_CSS_STYLE_BASEDON_NAME, style.BasedOnName);
            }

            if (!string.IsNullOrEmpty(style.LinkedStyleName))
            {
                AppendStyleValue(sb, HtmlFormatProvider.METADATA_CSS_STYLE_LINKED_NAME, style.LinkedStyleName);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Paragraphs with no CSS get no class. Otherwise the class name is p_ plus the hex hash of
        /// metadata and CSS, so paragraphs with identical definitions share one class within a
        /// single export.
        /// </summary>
        private void RegisterStyle(Paragraph paragraph)
        {
            bool checkLocalValueSource = this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses;

            string styleMetadata = this.GetStyleMetadataForElement(paragraph);
            string style = this.GetStyleForParagraph(paragraph.ParagraphProperties, checkLocalValueSource, paragraph.IsInList);
            if (!string.IsNullOrEmpty(style))
            {
                string definition = styleMetadata + style;
                string cssClassName = "p_" + definition.GetHashCode().ToString("X");

                cssClassName = this.GetOrRegisterElementClassName(cssClassName, definition);
                this.DocumentElementClasses.Add(paragraph, cssClassName);
            }
        }

        /// <summary>
        /// Only spans get local classes; other inlines are ignored. Naming follows the paragraph
        /// scheme, with the s_ prefix.
        /// </summary>
        private void RegisterStyle(Inline inline)
        {
            Span span = inline as Span;
            if (span != null)
            {
                bool checkLocalValueSource = this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses;

                string styleMetadata = this.GetStyleMetadataForElement(span);
                string style = this.GetStyleForSpan(span.SpanProperties, checkLocalValueSource);
                if (!string.IsNullOrEmpty(style))
                {
                    string definition = styleMetadata + style;
                    string cssClassName = "s_" + definition.GetHashCode().ToString("X");

                    cssClassName = this.GetOrRegisterElementClassName(cssClassName, definition);
                    this.DocumentElementClasses.Add(span, cssClassName);
                }
            }
        }

        /// <summary>
        /// Removes duplicates by generated name. The first time a name appears, the event runs, and
        /// its result is stored and added to CssClasses. Later elements with the same generated
        /// name reuse the stored name without raising the event again.
        /// </summary>
        private string GetOrRegisterElementClassName(string cssClassName, string cssDefinition)
        {
            if (this.DocumentElementClassesRenamed.ContainsKey(cssClassName))
            {
                cssClassName = this.DocumentElementClassesRenamed[cssClassName];
            }
            else
            {
                CssClassExportingEventArgs args = new CssClassExportingEventArgs(cssClassName, cssDefinition);
                this.Settings.OnCssClassExporting(args);
                this.DocumentElementClassesRenamed.Add(cssClassName, args.ClassName);
                this.CssClasses.Add(args.ClassName, args.ClassDefinition);

                cssClassName = args.ClassName;
            }
            return cssClassName;
        }

        /// <summary>
        /// Appends one declaration as name, colon, value and semicolon, so font-size and 12px give
        /// "font-size: 12px;".
        /// </summary>
        private static void AppendStyleValue(StringBuilder sb, string propertyName, string propertyValue)
        {
            sb.Append(propertyName + ": " + propertyValue + ";");
        }

        /// <summary>
        /// A variant of GetStyleForSpan used for the body reset rule. It always passes true for
        /// checkLocalValueSource, always uses the span key, and writes no highlight color.
        /// </summary>
        private string GetDefaultStyleForSpan(SpanProperties spanProps)
        {
            StringBuilder sb = new StringBuilder();
            string htmlTag = "span";

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, true, Span.FontFamilyProperty, htmlTag, "font-family"))
            {
                AppendStyleValue(sb, "font-family", "'" + spanProps.FontFamily.Source + "'");
            }

            if (!this.Settings.ExportFontStylesAsTags && !this.Settings.ExportItalicAsEm)
            {
                if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, true, Span.FontStyleProperty, htmlTag, "font-style"))
                {
                    AppendStyleValue(sb, "font-style", spanProps.FontStyle.ToString());
                }
            }

            if (!this.Settings.ExportFontStylesAsTags && !this.Settings.ExportBoldAsStrong)
            {
                if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, true, Span.FontWeightProperty, htmlTag, "font-weight"))
                {
                    AppendStyleValue(sb, "font-weight", spanProps.FontWeight.ToString().ToLower());
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, true, Span.FontSizeProperty, htmlTag, "font-size"))
            {
                AppendStyleValue(sb, "font-size", spanProps.FontSize.ToString(System.Globalization.CultureInfo.InvariantCulture) + "px");
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, true, Span.ForeColorProperty, htmlTag, "font-color"))
            {
                AppendStyleValue(sb, "color", HtmlHelper.ColorToString(spanProps.ForeColor));
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, true, Span.StrikethroughProperty, htmlTag, "line-through")
                || HtmlHelper.ShouldExportProperty(this.Settings, spanProps, true, Span.UnderlineDecorationProperty, htmlTag, "underline"))
            {
                if (spanProps.UnderlineDecoration != UnderlineTypes.None || spanProps.Strikethrough)
                {
                    List<string> textDecorations = new List<string>();

                    if (spanProps.UnderlineDecoration != UnderlineTypes.None && !this.Settings.ExportFontStylesAsTags)
                    {
                        textDecorations.Add("underline");
                    }

                    if (spanProps.Strikethrough)
                    {
                        textDecorations.Add("line-through");
                    }

                    if (textDecorations.Count > 0)
                    {
                        AppendStyleValue(sb, "text-decoration", string.Join(" ", textDecorations.ToArray()));
                    }
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Builds the CSS for a span's properties, each one gated by
        /// HtmlHelper.ShouldExportProperty with a tag key. When the span's parent has a heading
        /// style, the key becomes something like h2&gt;span, so checks for spans in headings are
        /// made apart from plain spans. Font style and weight are left out when the settings turn
        /// them into tags instead.
        /// </summary>
        private string GetStyleForSpan(SpanProperties spanProps, bool checkLocalValueSource)
        {
            StringBuilder sb = new StringBuilder();
            string htmlTag = "span";

            if (spanProps.OwnerDocumentElement != null && spanProps.OwnerDocumentElement.Parent != null
                && this.headingStyleNameRegex.IsMatch(spanProps.OwnerDocumentElement.Parent.StyleName))
            {
                string headingTag = this.GetHtmlHeadingTag(spanProps.OwnerDocumentElement.Parent.StyleName);
                htmlTag = headingTag + ">" + htmlTag;
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, checkLocalValueSource, Span.FontFamilyProperty, htmlTag, "font-family"))
            {
                AppendStyleValue(sb, "font-family", "'" + spanProps.FontFamily.Source + "'");
            }

            if (!this.Settings.ExportFontStylesAsTags && !this.Settings.ExportItalicAsEm)
            {
                if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, checkLocalValueSource, Span.FontStyleProperty, htmlTag, "font-style"))
                {
                    AppendStyleValue(sb, "font-style", spanProps.FontStyle.ToString());
                }
            }

            if (!this.Settings.ExportFontStylesAsTags && !this.Settings.ExportBoldAsStrong)
            {
                if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, checkLocalValueSource, Span.FontWeightProperty, htmlTag, "font-weight"))
                {
                    AppendStyleValue(sb, "font-weight", spanProps.FontWeight.ToString().ToLower());
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, checkLocalValueSource, Span.FontSizeProperty, htmlTag, "font-size"))
            {
                AppendStyleValue(sb, "font-size", spanProps.FontSize.ToString(System.Globalization.CultureInfo.InvariantCulture) + "px");
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, checkLocalValueSource, Span.ForeColorProperty, htmlTag, "color"))
            {
                AppendStyleValue(sb, "color", HtmlHelper.ColorToString(spanProps.ForeColor));
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, checkLocalValueSource, Span.HighlightColorProperty, htmlTag, "background-color"))
            {
                // A fully transparent highlight writes no background at all.
                if (spanProps.HighlightColor.A != 0)
                {
                    AppendStyleValue(sb, "background-color", HtmlHelper.ColorToString(spanProps.HighlightColor));
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, spanProps, checkLocalValueSource, Span.StrikethroughProperty, htmlTag, "line-through")
                || HtmlHelper.ShouldExportProperty(this.Settings, spanProps, checkLocalValueSource, Span.UnderlineDecorationProperty, htmlTag, "underline"))
            {
                if (spanProps.UnderlineDecoration != UnderlineTypes.None || spanProps.Strikethrough)
                {
                    List<string> textDecorations = new List<string>();

                    // Underline goes into the CSS only when it is not written as a u tag, while
                    // strikethrough always uses CSS. Example: text that is underlined and struck,
                    // with tags off, gives "text-decoration: underline line-through;".
                    if (spanProps.UnderlineDecoration != UnderlineTypes.None && !this.Settings.ExportFontStylesAsTags)
                    {
                        textDecorations.Add("underline");
                    }

                    if (spanProps.Strikethrough)
                    {
                        textDecorations.Add("line-through");
                    }

                    if (textDecorations.Count > 0 && !HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "text-decoration"))
                    {
                        AppendStyleValue(sb, "text-decoration", string.Join(" ", textDecorations.ToArray()));
                    }
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Builds paragraph CSS under the key h1 to h6 for heading paragraphs and p otherwise. The
        /// order is: margins from spacing and indents, line height from spacing and its type, text
        /// alignment mirrored for right to left, then background and direction.
        /// </summary>
        private string GetStyleForParagraph(ParagraphProperties parProps, bool checkLocalValueSource, bool isInList)
        {
            StringBuilder sb = new StringBuilder();
            string htmlTag = "p";

            if (parProps.OwnerDocumentElement != null && headingStyleNameRegex.IsMatch(parProps.OwnerDocumentElement.StyleName))
            {
                htmlTag = this.GetHtmlHeadingTag(parProps.OwnerDocumentElement.StyleName);
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.SpacingBeforeProperty, htmlTag, "margin-top"))
            {
                AppendStyleValue(sb, "margin-top", string.Format("{0}px", parProps.SpacingBefore.ToString(System.Globalization.CultureInfo.InvariantCulture)));
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.RightIndentProperty, htmlTag, "margin-right"))
            {
                AppendStyleValue(sb, "margin-right", string.Format("{0}px", parProps.RightIndent.ToString(System.Globalization.CultureInfo.InvariantCulture)));
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.SpacingAfterProperty, htmlTag, "margin-bottom"))
            {
                AppendStyleValue(sb, "margin-bottom", string.Format("{0}px", parProps.SpacingAfter.ToString(System.Globalization.CultureInfo.InvariantCulture)));
            }

            // In a list, the first-line indent is folded into the left margin and text-indent is
            // forced to 0. Example: a left indent of 48 and a first-line indent of -24 give
            // margin-left: 24px and text-indent: 0px.
            if (isInList)
            {
                Paragraph p = parProps.OwnerDocumentElement as Paragraph;
                if (p != null && !HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "margin-left"))
                {
                    var newLeftIndent = p.LeftIndent + p.FirstLineIndent;
                    AppendStyleValue(sb, "margin-left",
                        string.Format("{0}px", newLeftIndent.ToString(System.Globalization.CultureInfo.InvariantCulture)));
                }
            }
            else
            {
                if (HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.LeftIndentProperty, htmlTag, "margin-left"))
                {
                    AppendStyleValue(sb, "margin-left", string.Format("{0}px", parProps.LeftIndent.ToString(System.Globalization.CultureInfo.InvariantCulture)));
                }
            }

            if (isInList)
            {
                if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "text-indent"))
                {
                    AppendStyleValue(sb, "text-indent", "0px");
                }
            }
            else
            {
                if (HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.FirstLineIndentProperty, htmlTag, "text-indent"))
                {
                    AppendStyleValue(sb, "text-indent", string.Format("{0}px", parProps.FirstLineIndent.ToString(System.Globalization.CultureInfo.InvariantCulture)));
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.LineSpacingProperty, htmlTag, "line-height", parProps.LineSpacing)
                || HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.LineSpacingTypeProperty, htmlTag, "line-height", parProps.LineSpacing)) 
            {
                // Auto spacing is written as a unitless multiplier, so 1.15 gives line-height:
                // 1.15. Exact spacing is written in pixels, so 14 gives 14px. Any other spacing
                // type adds nothing.
                switch (parProps.LineSpacingType)
                {
                    case LineSpacingType.Auto:
                        AppendStyleValue(sb, "line-height", string.Format("{0}", parProps.LineSpacing.ToString(System.Globalization.CultureInfo.InvariantCulture)));
                        break;
                    case LineSpacingType.Exact:
                        AppendStyleValue(sb, "line-height", String.Format("{0}px", parProps.LineSpacing.ToString(System.Globalization.CultureInfo.InvariantCulture)));
                        break;
                }
            }

            // The mirrored alignment is also passed to HtmlHelper, so both the check and the
            // output use the value that appears in the CSS.
            RadTextAlignment textAlignment = this.GetPropertTextAlignment(parProps);
            string textAlignmentString = textAlignment.ToString().ToLower();
            if (HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.TextAlignmentProperty, htmlTag, "text-align", textAlignment))
            {
                AppendStyleValue(sb, "text-align", textAlignmentString);
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, parProps, checkLocalValueSource, Paragraph.BackgroundProperty, htmlTag, "background-color"))
            {
                // Transparent backgrounds are skipped; any other background goes through the
                // blended color conversion.
                if (parProps.Background.A != 0)
                {
                    AppendStyleValue(sb, "background-color", HtmlHelper.ColorToStringBlended(parProps.Background));
                }
            }

            if (parProps.FlowDirection == FlowDirection.RightToLeft && !HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "direction"))
            {
                AppendStyleValue(sb, "direction", "rtl");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Mirrors left and right for right-to-left paragraphs: Left becomes Right and Right
        /// becomes Left, while Center and any other value stay as they are. Left-to-right
        /// paragraphs keep their alignment.
        /// </summary>
        private RadTextAlignment GetPropertTextAlignment(ParagraphProperties paragraph)
        {
            if (paragraph.FlowDirection == FlowDirection.RightToLeft)
            {
                switch (paragraph.TextAlignment)
                {
                    case RadTextAlignment.Left:
                        return RadTextAlignment.Right;
                    case RadTextAlignment.Center:
                        return paragraph.TextAlignment;
                    case RadTextAlignment.Right:
                        return RadTextAlignment.Left;
                    default:
                        return paragraph.TextAlignment;
                }
            }

            return paragraph.TextAlignment;
        }

        /// <summary>
        /// Writes one style element when classes were collected or reset rules are wanted. It holds
        /// the reset rules for p and body first, then one rule per class in dictionary order, each
        /// selector prefixed with a dot.
        /// </summary>
        private void ExportStyles()
        {
            if (this.CssClasses.Count > 0 || this.ShouldExportResetCss())
            {
                this.writer.StartTag("style");
                this.writer.AddAttribute("type", "text/css");

                if (this.ShouldExportResetCss())
                {
                    this.ExportResetCss();
                }

                try
                {
                    foreach (string key in this.CssClasses.Keys)
                    {
                        this.ExportCssRule("." + key, this.CssClasses[key]);
                    }

                    this.writer.WriteValue("\r\n");
                }
                finally
                {
                    this.writer.EndTag();
                }
            }
        }

        /// <summary>
        /// Raw writes keep selectors and declarations from being escaped. Each rule starts on a new
        /// line, as in ".s_1F { font-size: 12px; } ".
        /// </summary>
        private void ExportCssRule(string key, string value)
        {
            this.writer.WriteRawValue("\r\n");
            this.writer.WriteRawValue(key);
            this.writer.WriteRawValue(" { ");
            this.writer.WriteRawValue(value);
            this.writer.WriteRawValue(" } ");
        }

        /// <summary>
        /// Writes base rules from the document's own default style: a p rule built from its
        /// paragraph properties and a body rule built from its span properties.
        /// </summary>
        private void ExportResetCss()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(this.GetStyleForParagraph(this.document.Style.ParagraphProperties, false, false));
            this.ExportCssRule("p", sb.ToString());
            sb.Clear();

            sb.Append(this.GetDefaultStyleForSpan(this.document.Style.SpanProperties));
            this.ExportCssRule("body", sb.ToString());
        }

        /// <summary>
        /// Returns a local-type metadata declaration when repository styles are exported as classes
        /// with metadata on. Otherwise it returns empty, so local definitions hold only CSS.
        /// </summary>
        private string GetStyleMetadataForElement(DocumentElement element)
        {
            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses && this.Settings.ExportStyleMetadata)
            {
                StringBuilder sb = new StringBuilder();
                AppendStyleValue(sb, HtmlFormatProvider.METADATA_CSS_STYLE_TYPE, HtmlFormatProvider.METADATA_CSS_STYLE_TYPE_LOCAL);

                return sb.ToString();
            }

            return string.Empty;
        }

        /// <summary>
        /// The reset rules are left out only when repository styles are not exported and styles go
        /// inline; every other combination writes them.
        /// </summary>
        private bool ShouldExportResetCss()
        {
            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.DontExportStyles)
            {
                return !(this.Settings.StylesExportMode == StylesExportMode.Inline);
            }

            return true;
        }

        /// <summary>
        /// Reads each side from the table's border grid rather than from the cell's own border
        /// property, passing true through to GetTableBorderGrid.
        /// </summary>
        private TableCellBorders GetActualCellBorders(TableCell cell)
        {
            Table table = cell.Row.Table;
            TableBorderGrid borderGrid = table.GetTableBorderGrid(true);

            Border left = borderGrid.GetLeftBorderItemForCell(cell).Border;
            Border right = borderGrid.GetRightBorderItemForCell(cell).Border;
            Border top = borderGrid.GetTopBorderItemForCell(cell).Border;
            Border bottom = borderGrid.GetBottomBorderItemForCell(cell).Border;

            return new TableCellBorders(left, top, right, bottom);
        }

        /// <summary>
        /// Returns the grid row index just past the cell: a cell in row 2 with RowSpan 2 gives 4.
        /// </summary>
        private int GetTableCellBottom(TableCell cell)
        {
            return cell.GridRowIndex + cell.RowSpan;
        }

        /// <summary>
        /// Returns the largest cell bottom over all cells, or 0 for a table with no cells.
        /// </summary>
        private int GetTableBottomGridIndex(Table table)
        {
            int tableBottom = 0;

            foreach (TableRow row in table.Rows)
            {
                foreach (TableCell cell in row.Cells)
                {
                    tableBottom = Math.Max(this.GetTableCellBottom(cell), tableBottom);
                }
            }

            return tableBottom;
        }

        /// <summary>
        /// Recalculates grid indexes first so that row spans, column indexes and the bottom index
        /// are current. A right-to-left table is wrapped in a right-aligned div and gets dir RTL.
        /// Each cell gets align matching the direction, valign top, rowspan and colspan only when
        /// not 1, and its blocks through ExportBlockContainer.
        /// </summary>
        private void ExportTable(Table table)
        {
            table.RecalculateGridIndexes();
            table.EnsureProperTableGridColumnsCount();
            int gridBottomIndex = this.GetTableBottomGridIndex(table);

            if (table.FlowDirection == FlowDirection.RightToLeft)
            {
                this.writer.StartTag("div");
                this.writer.AddAttribute("align", "right");
            }

            this.writer.StartTag("table");
            if (table.FlowDirection == FlowDirection.RightToLeft)
            {
                this.writer.AddAttribute("dir", "RTL");
            }

            this.AddStyleForTable(table);

            foreach (TableRow row in table.Rows)
            {
                this.writer.StartTag("tr");
                this.AddStyleForTableRow(row);
                foreach (TableCell cell in row.Cells)
                {
                    this.writer.StartTag("td");

                    this.AddStyleForTableCell(table, cell, gridBottomIndex == this.GetTableCellBottom(cell));

                    if (table.FlowDirection == FlowDirection.RightToLeft)
                    {
                        this.writer.AddAttribute("align", "right");
                    }
                    else
                    {
                        this.writer.AddAttribute("align", "left");
                    }

                    this.writer.AddAttribute("valign", "top");

                    if (cell.RowSpan != 1)
                    {
                        this.writer.AddAttribute("rowspan", cell.RowSpan.ToString());
                    }

                    if (cell.ColumnSpan != 1)
                    {
                        this.writer.AddAttribute("colspan", cell.ColumnSpan.ToString());
                    }

                    this.ExportBlockContainer(cell);

                    this.writer.EndTag();
                }
                this.writer.EndTag();
            }
            this.writer.EndTag();

            // Closes the wrapping div opened for right-to-left tables.
            if (table.FlowDirection == FlowDirection.RightToLeft)
            {
                this.writer.EndTag();
            }

        }

        internal void AddStyleForTable(Table table)
        {
            ExportStyle exportStyle = this.GetExportStyleForTable(table);
            this.WriteExportStyle(exportStyle);
        }

        /// <summary>
        /// Class mode indexes DocumentElementClasses directly, so the table must have been
        /// registered by FillStyles. A table with fixed structure and no other class falls back to
        /// its style name as its class. As with spans, a non-empty class list replaces an inline
        /// style.
        /// </summary>
        internal ExportStyle GetExportStyleForTable(Table table)
        {
            ExportStyle exportStyle = new ExportStyle();
            string className = string.Empty;

            if (this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses)
            {
                className = this.GetClassesForElement(table);
            }

            if (this.Settings.StylesExportMode == StylesExportMode.Class)
            {
                className += this.DocumentElementClasses[table];
            }
            else if (this.Settings.StylesExportMode == StylesExportMode.Inline)
            {
                TableProperties tableProperties = table.Properties as TableProperties;
                if (tableProperties != null)
                {
                    bool checkLocalValueSource = this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses;
                    string style = this.GetStyleForTable(tableProperties, checkLocalValueSource);
                    if (!string.IsNullOrEmpty(style))
                    {
                        exportStyle.StyleType = ExportStyleTypes.Style;
                        exportStyle.Content = style;
                    }
                }
            }

            if (string.IsNullOrEmpty(className) && table.HasFixedStructure && !string.IsNullOrEmpty(table.StyleName))
            {
                className += table.StyleName;
            }

            if (!string.IsNullOrEmpty(className))
            {
                exportStyle.StyleType = ExportStyleTypes.Class;
                exportStyle.Content = className;
            }

            return exportStyle;
        }

        internal void AddStyleForTableRow(TableRow tableRow)
        {
            ExportStyle exportStyle = this.GetExportStyleForTableRow(tableRow);
            this.WriteExportStyle(exportStyle);
        }

        /// <summary>
        /// Class mode reads the row's registered class; inline mode writes only a height.
        /// </summary>
        internal ExportStyle GetExportStyleForTableRow(TableRow tableRow)
        {
            ExportStyle exportStyle = new ExportStyle();
            if (this.Settings.StylesExportMode == StylesExportMode.Class)
            {
                string className = this.DocumentElementClasses[tableRow];

                if (!string.IsNullOrEmpty(className))
                {
                    exportStyle.StyleType = ExportStyleTypes.Class;
                    exportStyle.Content = className;
                }
            }
            else if (this.Settings.StylesExportMode == StylesExportMode.Inline)
            {
                string style = this.GetStyleForTableRow(tableRow);
                if (!string.IsNullOrEmpty(style))
                {
                    exportStyle.StyleType = ExportStyleTypes.Style;
                    exportStyle.Content = style;
                }
            }

            return exportStyle;
        }

        internal void AddStyleForTableCell(Table table, TableCell tableCell, bool isBottomCell)
        {
            ExportStyle exportStyle = this.GetExportStyleForTableCell(tableCell, table, isBottomCell);
            this.WriteExportStyle(exportStyle);
        }

        /// <summary>
        /// The cell's style type is set even when its content is empty, and WriteExportStyle then
        /// writes nothing for it.
        /// </summary>
        internal ExportStyle GetExportStyleForTableCell(TableCell tableCell, Table table, bool isBottomCell)
        {
            ExportStyle exportStyle = new ExportStyle();
            if (this.Settings.StylesExportMode == StylesExportMode.Class)
            {
                exportStyle.StyleType = ExportStyleTypes.Class;
                exportStyle.Content = this.DocumentElementClasses[tableCell];
            }
            else if (this.Settings.StylesExportMode == StylesExportMode.Inline)
            {
                exportStyle.StyleType = ExportStyleTypes.Style;
                exportStyle.Content = this.GetStyleForTableCell(table, tableCell, isBottomCell);
            }
            return exportStyle;
        }

        /// <summary>
        /// Builds table CSS: four borders, spacing or collapse, layout mode, preferred width,
        /// background and indent. Example: a preferred width of 50 percent gives width: 50%, and a
        /// fixed 300 gives width: 300px. An automatic width writes nothing.
        /// </summary>
        private string GetStyleForTable(TableProperties tableProperties, bool checkLocalValueSource)
        {
            StringBuilder sb = new StringBuilder();
            string htmlTag = "table";

            if (HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, checkLocalValueSource, Table.BordersProperty, htmlTag, "border-left"))
            {
                AppendStyleValue(sb, "border-left", HtmlHelper.BorderToCssString(tableProperties.Borders.Left));
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, checkLocalValueSource, Table.BordersProperty, htmlTag, "border-top"))
            {
                AppendStyleValue(sb, "border-top", HtmlHelper.BorderToCssString(tableProperties.Borders.Top));
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, checkLocalValueSource, Table.BordersProperty, htmlTag, "border-right"))
            {
                AppendStyleValue(sb, "border-right", HtmlHelper.BorderToCssString(tableProperties.Borders.Right));
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, checkLocalValueSource, Table.BordersProperty, htmlTag, "border-bottom"))
            {
                AppendStyleValue(sb, "border-bottom", HtmlHelper.BorderToCssString(tableProperties.Borders.Bottom));
            }

            // Unless border-spacing is forbidden, the table gets either a spacing value or
            // border-collapse. Collapse is chosen when the spacing is 0 or is not to be exported.
            if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "border-spacing"))
            {
                if (tableProperties.CellSpacing != 0 && HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, checkLocalValueSource, Table.CellSpacingProperty, htmlTag, "border-spacing"))
                {
                    AppendStyleValue(sb, "border-spacing", HtmlHelper.DipToPixelCssString(tableProperties.CellSpacing));
                }
                else
                {
                    AppendStyleValue(sb, "border-collapse", "collapse");
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, checkLocalValueSource, Table.LayoutModeProperty, htmlTag, "table-layout"))
            {
                if (tableProperties.LayoutMode == TableLayoutMode.Fixed)
                {
                    AppendStyleValue(sb, "table-layout", "fixed");
                }
                else if (tableProperties.LayoutMode == TableLayoutMode.Autofit)
                {
                    AppendStyleValue(sb, "table-layout", "auto");
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, checkLocalValueSource, Table.PreferredWidthProperty, htmlTag, "width")
                && tableProperties.PreferredWidth != null && tableProperties.PreferredWidth.Type != TableWidthUnitType.Auto)
            {
                if (tableProperties.PreferredWidth.Type == TableWidthUnitType.Percent)
                {
                    AppendStyleValue(sb, "width", tableProperties.PreferredWidth.Value + "%");
                }
                else if (tableProperties.PreferredWidth.Type == TableWidthUnitType.Fixed)
                {
                    AppendStyleValue(sb, "width", tableProperties.PreferredWidth.Value + "px");
                }
            }

            // The background and indent checks pass false for checkLocalValueSource, whatever
            // value the caller gave.
            if (HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, false, Table.BackgroundProperty, htmlTag, "background-color"))
            {
                if (tableProperties.Background.A != 0)
                {
                    AppendStyleValue(sb, "background-color", HtmlHelper.ColorToStringBlended(tableProperties.Background));
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, tableProperties, false, Table.TableIndentProperty, htmlTag, "margin-left") && tableProperties.TableIndent != 0)
            {
                AppendStyleValue(sb, "margin-left", HtmlHelper.DipToPixelCssString(tableProperties.TableIndent));
            }

            return sb.ToString();
        }

        /// <summary>
        /// Height is written in pixels only when it is positive; rows with zero or negative height
        /// get no height.
        /// </summary>
        private string GetStyleForTableRow(TableRow tableRow)
        {
            StringBuilder sb = new StringBuilder();
            string htmlTag = "tr";

            if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "height"))
            {
                double height = ((TableRowProperties)tableRow.Properties).Height;
                if (height > 0)
                {
                    AppendStyleValue(sb, "height", height.ToString(System.Globalization.CultureInfo.InvariantCulture) + "px");
                }
            }

            return sb.ToString();
        }

        /// <summary>
        /// Builds cell CSS: the four resolved borders, padding unless it equals the default, the
        /// width taken from the grid, then background and vertical alignment.
        /// </summary>
        private string GetStyleForTableCell(Table table, TableCell tableCell, bool isBottomCell)
        {
            StringBuilder sb = new StringBuilder();
            DocumentElementPropertiesBase cellProperties = tableCell.Properties;
            string htmlTag = "td";

            TableCellBorders cellBorders = this.GetActualCellBorders(tableCell);

            if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "border-left"))
            {
                AppendStyleValue(sb, "border-left", HtmlHelper.BorderToCssString(cellBorders.Left));
            }

            if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "border-top"))
            {
                AppendStyleValue(sb, "border-top", HtmlHelper.BorderToCssString(cellBorders.Top));
            }

            if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "border-right"))
            {
                AppendStyleValue(sb, "border-right", HtmlHelper.BorderToCssString(cellBorders.Right));
            }

            if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "border-bottom"))
            {
                AppendStyleValue(sb, "border-bottom", HtmlHelper.BorderToCssString(cellBorders.Bottom));
            }

            if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "padding") && !HtmlDefaultValues.IsDefaultValue(htmlTag, "padding", tableCell.Padding.All))
            {
                // The shorthand order is top, right, bottom, left, which is the order CSS reads
                // four values in.
                AppendStyleValue(sb, "padding",
                    HtmlHelper.DipToPixelCssString(tableCell.Padding.Top) + " " +
                    HtmlHelper.DipToPixelCssString(tableCell.Padding.Right) + " " +
                    HtmlHelper.DipToPixelCssString(tableCell.Padding.Bottom) + " " +
                    HtmlHelper.DipToPixelCssString(tableCell.Padding.Left));
            }

            if (!HtmlHelper.IsPropertyForbiddenForExport(this.Settings, htmlTag, "width"))
            {
                TableWidthUnit totalTableCellWidth = this.GetTotalTableCellWidth(table, tableCell);
                if (totalTableCellWidth != null)
                {
                    if (totalTableCellWidth.Type == TableWidthUnitType.Percent)
                    {
                        // Percent widths are truncated to whole numbers, so 33.7 becomes 33%.
                        // Fixed widths keep their fraction in pixels.
                        AppendStyleValue(sb, "width", ((int)totalTableCellWidth.Value).ToString(System.Globalization.CultureInfo.InvariantCulture) + "%");
                    }
                    else if (totalTableCellWidth.Type == TableWidthUnitType.Fixed)
                    {
                        AppendStyleValue(sb, "width", totalTableCellWidth.Value.ToString(System.Globalization.CultureInfo.InvariantCulture) + "px");
                    }
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, cellProperties, false, TableCell.BackgroundProperty, htmlTag, "background-color"))
            {
                if (tableCell.Background.A != 0)
                {
                    AppendStyleValue(sb, "background-color", HtmlHelper.ColorToStringBlended(tableCell.Background));
                }
            }

            if (HtmlHelper.ShouldExportProperty(this.Settings, cellProperties, false, TableCell.BackgroundProperty, htmlTag, "vertical-align"))
            {
                AppendStyleValue(sb, "vertical-align", HtmlHelper.VerticalAlignmentToString(tableCell.VerticalAlignment));
            }

            return sb.ToString();
        }

        /// <summary>
        /// The starting width is the column's preferred width, else the cell's preferred width,
        /// else the column's actual width wrapped as a new unit. Spanned columns then add their
        /// widths.
        /// </summary>
        private TableWidthUnit GetTotalTableCellWidth(Table table, TableCell tableCell)
        {
            TableWidthUnit result = table.Grid.Columns[tableCell.GridColumnIndex].PreferredWidth;
            if (result == null)
            {
                result = tableCell.PreferredWidth;
            }

            if (result == null)
            {
                result = new TableWidthUnit(table.Grid.Columns[tableCell.GridColumnIndex].Width);
            }

            if (tableCell.ColumnSpan > 1)
            {
                // The loop starts after the cell's own column and ends at the last spanned
                // column. With GridColumnIndex 1 and ColumnSpan 3, it adds columns 2 and 3 on top
                // of the column 1 starting value.
                for (int i = tableCell.GridColumnIndex + 1; i < tableCell.ColumnSpan + tableCell.GridColumnIndex; i++)
                {
                    TableWidthUnit columnWidth = table.Grid.Columns[i].PreferredWidth;
                    if (columnWidth == null)
                    {
                        columnWidth = new TableWidthUnit(table.Grid.Columns[i].Width);
                    }

                    // The sum keeps the starting value's unit type and adds raw values, whatever
                    // each spanned column's unit is.
                    result = new TableWidthUnit(result.Type, result.Value + columnWidth.Value);
                }
            }

            return result;
        }

        /// <summary>
        /// Tables whose properties are not TableProperties are not registered. Other tables get
        /// tbl_ plus the hash of their metadata and CSS.
        /// </summary>
        private void RegisterStyle(Table table)
        {
            TableProperties tableProperties = table.Properties as TableProperties;
            if (tableProperties == null)
            {
                return;
            }

            bool checkLocalValueSource = this.Settings.StyleRepositoryExportMode == StyleRepositoryExportMode.ExportStylesAsCssClasses;

            string styleMetadata = this.GetStyleMetadataForElement(table);
            string definition = styleMetadata + this.GetStyleForTable(tableProperties, checkLocalValueSource);
            string cssClassName = "tbl_" + definition.GetHashCode().ToString("X");

            cssClassName = this.GetOrRegisterElementClassName(cssClassName, definition);
            this.DocumentElementClasses.Add(table, cssClassName);
        }

        /// <summary>
        /// Every row is registered, even with an empty definition, so the direct index in
        /// GetExportStyleForTableRow always finds it.
        /// </summary>
        private void RegisterStyle(TableRow tableRow)
        {
            string styleMetadata = this.GetStyleMetadataForElement(tableRow);
            string definition = styleMetadata + this.GetStyleForTableRow(tableRow);
            string cssClassName = "tr_" + definition.GetHashCode().ToString("X");

            cssClassName = this.GetOrRegisterElementClassName(cssClassName, definition);
            this.DocumentElementClasses.Add(tableRow, cssClassName);
        }

        /// <summary>
        /// Every cell is registered under tc_ plus the hash of its metadata and CSS, so cells with
        /// identical definitions share a class and a single rule.
        /// </summary>
        private void RegisterStyle(Table table, TableCell tableCell, bool isBottomCell)
        {
            string styleMetadata = this.GetStyleMetadataForElement(tableCell);
            string cellStyle = this.GetStyleForTableCell(table, tableCell, isBottomCell);
            string name = styleMetadata + cellStyle;
            string cssClassName = "tc_" + name.GetHashCode().ToString("X");

            cssClassName = this.GetOrRegisterElementClassName(cssClassName, name);
            this.DocumentElementClasses.Add(tableCell, cssClassName);
        }
    }
}
