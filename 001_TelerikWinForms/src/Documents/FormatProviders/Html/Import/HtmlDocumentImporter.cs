/*
 * Builds a RadDocument from an HTML stream. Import parses the stream into a DOM, registers every
 * style element's rule sets with the StyleEvaluator, and turns class and plain element selectors
 * into document style definitions. It then walks the body recursively through ProcessNode. For
 * each node, ProcessNode pushes tag-implied and node styles onto the evaluator and hands the node
 * to a list, paragraph, code block, table or generic handler, and the evaluator's state is popped
 * once the node and its descendants are done. A stack of HtmlDocumentImporterState holds the block
 * container being filled and flags saying whether a paragraph or block element just closed, while
 * listStack, listLevel and shouldAddToList carry list context across nested calls. Paragraph and
 * span formatting is read through EvaluateProperty delegates, so the same fill methods work on
 * live DOM nodes and on bare CSS declarations.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.IO;
using System.Globalization;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;
using Telerik.WinForms.Documents.FormatProviders.Html.Import.CssEngine;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using System.Text.RegularExpressions;
using FontFamilyInfo = Telerik.WinForms.Documents.Layout.FontFamilyInfo;
using Unit = Telerik.WinForms.Documents.FormatProviders.Html.CSS.Unit;
using Telerik.WinForms.Documents;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Import
{
    public class HtmlDocumentImporter
    {
        /// <summary>
        /// State of the innermost element being processed. stateStack is created in Import, so this
        /// is only usable during an import, after the root state holding the section has been
        /// pushed.
        /// </summary>
        internal HtmlDocumentImporterState CurrentState
        {
            get
            {
                return stateStack.Peek();
            }
        }

        /// <summary>
        /// Last block of the current container, either the section or a table cell. Content
        /// handlers test it to decide whether to append to an open paragraph or to start a new one.
        /// </summary>
        private Block CurrentBlock
        {
            get
            {
                return CurrentState.Container.Blocks.Last;
            }
        }

        internal StyleEvaluator StyleEvaluator
        {
            get
            {
                return styleEvaluator;
            }
        }

        /// <summary>
        /// The child state gets the parent's container and a clone of its properties, but its
        /// IsAfterParagraph and IsAfterBlock flags start false because the copy constructor does
        /// not carry them over.
        /// </summary>
        internal void PushState()
        {
            stateStack.Push(new HtmlDocumentImporterState(stateStack.Peek()));
        }

        /// <summary>
        /// Discards the child state. Callers that need a flag from the child, as ProcessGenericNode
        /// does with IsAfterParagraph, must read it before popping.
        /// </summary>
        internal void PopState()
        {
            stateStack.Pop();
        }

        private const string FontFamilySeparator = ",";

        /// <summary>
        /// A src starting with this prefix is decoded from the attribute itself by
        /// LoadImageFromBase64String, and the LoadImage event is not raised for it.
        /// </summary>
        private static readonly string INLINE_IMAGE_PREFIX = "data:image/";

        /// <summary>
        /// Supplies the heading and stylesheet flags and raises the image, font and UI container
        /// events during import.
        /// </summary>
        private HtmlImportSettings importSettings;
        /// <summary>
        /// Rebuilt on every Import call, as are listStack and stateStack, while styleEvaluator
        /// lives as long as the importer.
        /// </summary>
        private RadDocument document;

        private StyleEvaluator styleEvaluator;

        /// <summary>
        /// Processing instructions are dropped by ProcessNode before any style is pushed for them.
        /// </summary>
        private static readonly NodeType[] NodeTypesToSkip = { NodeType.PROCESSING_INSTRUCTION_NODE };

        //http://www.w3.org/TR/css3-fonts/#font-size-prop
        private static readonly double[] AbsoluteFontSizes = { 10, 13, 16, 18, 24, 30, 36 };

        //http://www.w3.org/TR/css3-fonts/#font-size-prop
        private static readonly string[] CssRelativeFontSizes = new string[] { "xx-small", "x-small", "small", "medium", "large", "x-large", "xx-large" };
        /// <summary>
        /// Base index into CssRelativeFontSizes for relative font tag sizes: size="+1" gives index
        /// 2 + 1 = 3, which is "medium".
        /// </summary>
        private static readonly int FontTagDefaultSize = 2;

        /// <summary>
        /// Maps tag names to DocumentNodeType flag sets. Lookups use the default string comparer,
        /// so they are case-sensitive. A name that is not listed gets DocumentNodeType.Container,
        /// which among other things keeps childless unknown tags from counting as content nodes.
        /// Several tags carry more than one flag: ul, ol and li are also Paragraph, and div and
        /// blockquote are BlockElement as well as CanContainText.
        /// </summary>
        private static Dictionary<string, DocumentNodeType> nodeTypes = new Dictionary<string, DocumentNodeType>()
                                                              {
                                                                  { "body",DocumentNodeType.CanContainText},
                                                                  { "p", DocumentNodeType.Paragraph },
                                                                  { "#text", DocumentNodeType.Span },
                                                                  { "span", DocumentNodeType.Span },
                                                                  { "b" , DocumentNodeType.Span },
                                                                  { "strong" , DocumentNodeType.Span },
                                                                  { "i", DocumentNodeType.Span },
                                                                  { "em", DocumentNodeType.Span },
                                                                  { "u" , DocumentNodeType.Span },
                                                                  { "s" , DocumentNodeType.Span },
                                                                  { "strike" , DocumentNodeType.Span },
                                                                  { "a" , DocumentNodeType.Span | DocumentNodeType.Annotation},
                                                                  { "h1" , DocumentNodeType.Paragraph },
                                                                  { "h2" , DocumentNodeType.Paragraph },
                                                                  { "h3" , DocumentNodeType.Paragraph},
                                                                  { "h4" , DocumentNodeType.Paragraph },
                                                                  { "h5" , DocumentNodeType.Paragraph },
                                                                  { "h6" , DocumentNodeType.Paragraph },
                                                                  { "br" , DocumentNodeType.LineBreak },
                                                                  { "img", DocumentNodeType.Image},
                                                                  { "ul", DocumentNodeType.Paragraph | DocumentNodeType.UnorderedList },
                                                                  { "ol", DocumentNodeType.Paragraph | DocumentNodeType.OrderedList },
                                                                  { "li", DocumentNodeType.Paragraph | DocumentNodeType.ListItem },
                                                                  { "div", DocumentNodeType.CanContainText | DocumentNodeType.BlockElement },
                                                                  { "font", DocumentNodeType.Span },
                                                                  { "sub", DocumentNodeType.Span },
                                                                  { "sup", DocumentNodeType.Span },
                                                                  { "table" , DocumentNodeType.Table },
                                                                  { "tr" , DocumentNodeType.TableRow },
                                                                  { "th" , DocumentNodeType.CanContainText | DocumentNodeType.TableCell },
                                                                  { "td" , DocumentNodeType.CanContainText | DocumentNodeType.TableCell },
                                                                  { "pre", DocumentNodeType.CanContainText },
                                                                  { "blockquote", DocumentNodeType.CanContainText | DocumentNodeType.BlockElement},
                                                                  { "code", DocumentNodeType.CanContainText}
                                                              };

        /// <summary>
        /// Applied by ProcessContentNode to the parent of a text node. Text directly inside table
        /// or tr, or inside any tag missing from nodeTypes, is therefore dropped, while ul, ol and
        /// li accept text through their Paragraph flag.
        /// </summary>
        internal static bool NodeCanContainText(INode node)
        {
            var nodeType = GetNodeType(node);

            // Span or Paragraph alone is enough. CanContainText is only needed for body, div, pre,
            // blockquote, code, th and td.
            if ((nodeType & DocumentNodeType.Span) == DocumentNodeType.Span || (nodeType & DocumentNodeType.Paragraph) == DocumentNodeType.Paragraph)
            {
                return true;
            }

            return (nodeType & DocumentNodeType.CanContainText) == DocumentNodeType.CanContainText;
        }

        private static bool NodeIsImage(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.Image) == DocumentNodeType.Image;
        }

        /// <summary>
        /// True for tag names absent from nodeTypes, because GetNodeType returns Container for
        /// them.
        /// </summary>
        private static bool NodeIsContainer(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.Container) == DocumentNodeType.Container;
        }

        internal static bool NodeIsSpanNode(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.Span) == DocumentNodeType.Span;
        }

        private static bool NodeIsAnnotation(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.Annotation) == DocumentNodeType.Annotation;
        }

        private static bool NodeIsLineBreak(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.LineBreak) == DocumentNodeType.LineBreak;
        }

        internal static bool NodeIsParagraph(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.Paragraph) == DocumentNodeType.Paragraph;
        }

        /// <summary>
        /// Leaf handling applies to childless nodes whose name is in nodeTypes, such as text, br
        /// and img, and also to empty known tags like an empty p. Those go to ProcessContentNode
        /// instead of their structural handlers.
        /// </summary>
        internal static bool NodeIsContentNode(INode node)
        {
            if (node.ChildNodes.Length == 0 && !NodeIsContainer(node))
            {
                return true;
            }

            return false;
        }

        /// <summary>
        /// The match is a substring test on the whole class attribute, through NodeHasClass.
        /// </summary>
        internal static bool NodeIsCodeSnippet(INode node)
        {
            return HtmlDocumentImporter.NodeHasClass(node, RadDocumentDefaultStyles.CodeBlockStyleName);
        }

        /// <summary>
        /// Requires both the reCodeBlock class text and the BlockElement flag, so only div and
        /// blockquote qualify.
        /// </summary>
        internal static bool NodeIsRadEditorCodeSnippet(INode node)
        {
            if (HtmlDocumentImporter.NodeHasClass(node, "reCodeBlock"))
            {
                return HtmlDocumentImporter.NodeIsBlockElement(node);
            }
            return false;
        }

        /// <summary>
        /// A null or empty class attribute never matches. Otherwise any occurrence of className
        /// inside the attribute text counts, even as part of a longer class name.
        /// </summary>
        internal static bool NodeHasClass(INode node, string className)
        {
            string classText = node.GetAttributeValue("class");
            if (!string.IsNullOrEmpty(classText) && classText.Contains(className))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Decides whether ProcessNode treats a node as a list. A non-inherited list-style-type on
        /// the node wins. Without one, ol gives Decimal, ul gives Bullet and every other node gives
        /// null.
        /// </summary>
        private static ListNumberingFormat? GetNodeNumberingFormat(StyleEvaluator styleEvaluator, INode node)
        {
            PropertyEvaluationResult result;
            // The inherit flag is false, so a list-style-type set on an ancestor does not turn its
            // children into lists.
            if (styleEvaluator.EvaluatePropertyValue(node, "list-style-type", false, out result, null))
            {
                return HtmlHelper.StringToListNumberingFormat(result.Value.ToString());
            }

            if ((GetNodeType(node) & DocumentNodeType.OrderedList) == DocumentNodeType.OrderedList)
            {
                return ListNumberingFormat.Decimal;
            }
            if ((GetNodeType(node) & DocumentNodeType.UnorderedList) == DocumentNodeType.UnorderedList)
            {
                return ListNumberingFormat.Bullet;
            }

            return null;
        }

        private static bool NodeIsListItem(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.ListItem) == DocumentNodeType.ListItem;
        }

        internal static bool NodeIsBlockElement(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.BlockElement) == DocumentNodeType.BlockElement;
        }

        internal static bool NodeIsTable(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.Table) == DocumentNodeType.Table;
        }

        internal static bool NodeIsTableRow(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.TableRow) == DocumentNodeType.TableRow;
        }

        internal static bool NodeIsTableCell(INode node)
        {
            return (GetNodeType(node) & DocumentNodeType.TableCell) == DocumentNodeType.TableCell;
        }

        /// <summary>
        /// A null name gives Unknown, a listed name gives its mapped flags, and any other name
        /// gives Container.
        /// </summary>
        private static DocumentNodeType GetNodeType(INode node)
        {
            if (node.NodeName == null)
            {
                return DocumentNodeType.Unknown;
            }

            if (nodeTypes.ContainsKey(node.NodeName))
            {
                return nodeTypes[node.NodeName];
            }

            return DocumentNodeType.Container;
        }
        /// <summary>
        /// One-shot flag. ProcessListNode sets it before each li, and OpenParagraph sets it when
        /// replacing an empty listed paragraph. The next CreateParagraphFromNode adds that
        /// paragraph to the list on top of listStack at listLevel and clears the flag, so only the
        /// first paragraph of a list item becomes a list paragraph.
        /// </summary>
        private bool shouldAddToList = false;
        /// <summary>
        /// Each entry pairs a DocumentList with one flag per list level. A flag marks a level whose
        /// style was already set by a nested HTML list. A second nested list at a used level with a
        /// different level style pushes a new entry.
        /// </summary>
        private Stack<Tuple<DocumentList, bool[]>> listStack;
        /// <summary>
        /// Nesting depth of the list being processed, 0 for the outermost. ProcessListNode raises
        /// it for each nested list and lowers it on the way out.
        /// </summary>
        private int listLevel = 0;
        /// <summary>
        /// Unanchored, so it matches any name containing h followed by a digit from 1 to 6.
        /// SetParagraphStyleFromNode reads the level from the name's last character.
        /// </summary>
        private Regex regex = new Regex("h[1-6]");
        /// <summary>
        /// Holds one HtmlDocumentImporterState per open element scope. The bottom entry is the root
        /// state whose container is the document's single section.
        /// </summary>
        private Stack<HtmlDocumentImporterState> stateStack;

        /// <summary>
        /// The evaluator is built once here, so it outlives individual Import calls.
        /// UseDefaultStylesheetForFontProperties is therefore read only when the importer is
        /// constructed.
        /// </summary>
        public HtmlDocumentImporter(HtmlImportSettings importSettings)
        {
            this.importSettings = importSettings;

            this.styleEvaluator = new StyleEvaluator(importSettings.UseDefaultStylesheetForFontProperties);
        }

        /// <summary>
        /// Appends to whichever container the current state holds, so inside ProcessTableCell
        /// blocks land in the cell and not in the section.
        /// </summary>
        internal void AddBlock(Block newBlock)
        {
            CurrentState.Container.Blocks.Add(newBlock);
        }

        /// <summary>
        /// Parses the stream as UTF-8 and returns a new document. If the HTML has no body element,
        /// the document is returned with one empty section and no stylesheet processing.
        /// </summary>
        public RadDocument Import(System.IO.Stream input)
        {
            HtmlParser htmlParser = new Telerik.WinForms.Documents.FormatProviders.Html.Parsing.HtmlParser();
            HtmlParserMessageCollection msgs = new HtmlParserMessageCollection();

            htmlParser.Options.CharEncoding = Telerik.WinForms.Documents.FormatProviders.Html.Parsing.CharEncoding.UTF8;
            IDocument htmlDocument = htmlParser.ParseDom(input, msgs);

            // Clearing the default spacing values on the document style leaves paragraph spacing
            // to margins from the HTML or CSS.
            this.document = new RadDocument();
            this.document.Style.ParagraphProperties.spacingBeforeProperty.ClearValue();
            this.document.Style.ParagraphProperties.spacingAfterProperty.ClearValue();

            // The heading definitions are rewritten before any content is created.
            // SetParagraphStyleFromNode then only assigns heading style names.
            if (this.importSettings.UseHtmlHeadingStyles)
            {
                this.ChangeDocumentHeadingAsHtmlStyles(this.document);
            }

            // All content goes into this one section. Only table cells act as separate containers.
            var section = new Section();
            document.Sections.Add(section);

            HtmlDocumentImporterState newState = new HtmlDocumentImporterState();
            newState.Container = section;

            // Per-import state is reset here. The root state has to be on the stack before
            // ProcessNode or AddBlock runs.
            this.shouldAddToList = false;
            this.listStack = new Stack<Tuple<DocumentList, bool[]>>();
            this.stateStack = new Stack<HtmlDocumentImporterState>();

            stateStack.Push(newState);

            var bodies = htmlDocument.GetElementsByTagName("body");

            if (bodies == null || bodies.Length == 0)
            {
                return document;
            }

            // Style elements anywhere in the DOM, not only in head, are read. Only the first
            // child's text is parsed, and a style element with no children is skipped.
            INodeList styleBodies = htmlDocument.GetElementsByTagName("style");
            foreach (INode styleBody in styleBodies.Children())
            {
                if (styleBody.FirstChild != null)
                {
                    IList<RuleSet> ruleSets = Parser.ParseStyleNodeValue(styleBody.FirstChild.NodeValue);
                    foreach (RuleSet ruleSet in ruleSets)
                    {
                        this.styleEvaluator.RegisterRuleSet(ruleSet);
                    }
                }
            }

            // Must run after the rule sets are registered, because it builds style definitions
            // from styleEvaluator.RuleSets.
            this.ExtractStyleDefinitionsFromCss();
            // Only the first body element is imported.
            INode body = bodies.Item(0);

            this.ProcessNode(body);

            //delete last paragraph if empty
            Paragraph lastParagraph = this.document.Sections.First.Blocks.Last as Paragraph;
            // Only a paragraph with no inlines at all is removed. A trailing paragraph holding,
            // for example, a single line break is kept.
            if (lastParagraph != null && lastParagraph.Inlines.First == null)
            {
                this.document.Sections.First.Blocks.Remove(lastParagraph);
            }

            return this.document;
        }

        /// <summary>
        /// Builds an image from the node. CSS width and height take priority over the HTML
        /// attributes unless the CSS value is in percent. For example, style="width:50%"
        /// width="200" gives Width 200, and a missing attribute then leaves Width unset.
        /// </summary>
        private ImageInline CreateImageInlineFromNode(INode currNode)
        {
            ImageInline img = new ImageInline();
            string imageSrc = currNode.GetAttributeValue("src");

            object widthAttrValue = currNode.GetAttributeValue("width");
            PropertyEvaluationResult result;

            if (styleEvaluator.EvaluatePropertyValue(currNode, "width", true, out result, null) && !(result.Unit.HasValue && result.Unit.Value == Unit.Percent))
            {
                img.Width = result.ValueAsDouble;
            }
            else if (widthAttrValue != null)
            {
                // The attribute text is converted by HtmlHelper.ConvertToDouble. The attribute is
                // only used when CSS gave no usable non-percent value.
                img.Width = HtmlHelper.ConvertToDouble(widthAttrValue);
            }

            object heightAttrValue = currNode.GetAttributeValue("height");
            if (styleEvaluator.EvaluatePropertyValue(currNode, "height", true, out result, null) && !(result.Unit.HasValue && result.Unit.Value == Unit.Percent))
            {
                img.Height = result.ValueAsDouble;
            }
            else if (heightAttrValue != null)
            {
                img.Height = HtmlHelper.ConvertToDouble(heightAttrValue);
            }

            // alt and title are copied only when present. Otherwise the image keeps its defaults.
            object altText = currNode.GetAttributeValue("alt");
            if (altText != null)
            {
                img.Alt = (string)altText;
            }

            object titleText = currNode.GetAttributeValue("title");
            if (titleText != null)
            {
                img.Title = (string)titleText;
            }

            if (imageSrc != null)
            {
                // The prefix test is ordinal and case-sensitive, so only lowercase data:image/
                // sources are decoded inline.
                if (imageSrc.StartsWith(INLINE_IMAGE_PREFIX))
                {
                    LoadImageFromBase64String(img, imageSrc);
                }
                else
                {
                    // Other sources raise LoadImage. A handler may rewrite Url or set Handled to
                    // keep the importer from assigning UriSource.
                    LoadImageEventArgs eventArgs = new LoadImageEventArgs(img, imageSrc);
                    // importSettings is only null-checked here. Other members of the class
                    // dereference it without a check.
                    if (this.importSettings != null)
                    {
                        this.importSettings.CallOnLoadImageEvent(eventArgs);
                    }

                    if (!eventArgs.Handled)
                    {
                        // RelativeOrAbsolute accepts both relative paths and full URIs without
                        // resolving them against any base address.
                        img.UriSource = new Uri(eventArgs.Url, UriKind.RelativeOrAbsolute);
                    }
                }
            }
            return img;
        }

        /// <summary>
        /// Reads a data URI such as "data:image/png;base64,XYZ". The text between the prefix and
        /// the first ';' is lowercased into the extension, here "png". The text after the first ','
        /// is stored as RawData, here "XYZ". Extensions outside the listed set leave the image
        /// without data.
        /// </summary>
        private void LoadImageFromBase64String(ImageInline img, string imageSrc)
        {
            int formatEndIndex = imageSrc.IndexOf(';');
            int imageStartIndex = imageSrc.IndexOf(',');
            string extension = imageSrc.Substring(INLINE_IMAGE_PREFIX.Length, formatEndIndex - INLINE_IMAGE_PREFIX.Length).ToLower();

            // The check is an exact string comparison after lowercasing, so "image/svg+xml" or
            // "x-icon" sources are ignored.
            if (extension == "jpg" || extension == "jpeg" || extension == "png" || extension == "bmp" || extension == "tif" || extension == "tiff" || extension == "gif")
            {
                img.Extension = extension;
                imageSrc = imageSrc.Substring(imageStartIndex + 1);
                img.RawData = imageSrc;
            }
        }

        /// <summary>
        /// The style is assigned before the properties because SetParagraphPropertiesFromNode walks
        /// paragraph.Style and its BasedOn chain to build the cascade. List membership comes last
        /// and consumes shouldAddToList.
        /// </summary>
        private Paragraph CreateParagraphFromNode(INode node)
        {
            Paragraph paragraph = new Paragraph();

            this.SetParagraphStyleFromNode(paragraph, node);
            this.SetParagraphPropertiesFromNode(node, paragraph);

            // The listStack.Count check covers the empty-list-paragraph path in OpenParagraph,
            // where shouldAddToList is set even when no list is open. In that case the flag is
            // left set.
            if (this.shouldAddToList && this.listStack.Count > 0)
            {
                this.listStack.Peek().Item1.AddParagraph(paragraph, this.listLevel);
                this.shouldAddToList = false;
            }

            return paragraph;
        }

        /// <summary>
        /// Heading nodes get the named heading style when HTML heading styles are enabled. Other
        /// nodes take the paragraph style the evaluator currently reports, or Normal Web when it
        /// reports none.
        /// </summary>
        private void SetParagraphStyleFromNode(Paragraph paragraph, INode node)
        {
            StyleDefinition currStyle = styleEvaluator.GetCurrentParagraphStyle();

            if (importSettings.UseHtmlHeadingStyles && this.regex.IsMatch(node.NodeName))
            {
                // The level digit is the last character of the node name, so h3 gives 3.
                string levelNumber = node.NodeName.Substring(node.NodeName.Length - 1, 1);
                string headingStyleName = RadDocumentDefaultStyles.GetHeadingStyleNameByIndex(int.Parse(levelNumber));

                paragraph.StyleName = headingStyleName;
                if (currStyle != null)
                {
                    // Only properties whose value source is Local are copied from the current
                    // evaluator style. The heading style stays in effect and is refined locally.
                    paragraph.Properties.CopyAllPropertiesFrom(currStyle.ParagraphProperties, valueSource => valueSource == RadValueSource.Local);
                }
            }
            else
            {
                if (currStyle != null)
                {
                    paragraph.Style = currStyle;
                }
                else
                {
                    paragraph.StyleName = RadDocumentDefaultStyles.NormalWebStyleName;
                }
            }
        }

        /// <summary>
        /// Swaps Left and Right when the flow direction of the properties being filled is
        /// RightToLeft. For example, text-align:left in an rtl paragraph becomes Right. Center and
        /// Justify pass through unchanged.
        /// </summary>
        private RadTextAlignment ConvertToProperTextAlignment(ParagraphProperties paragraphProps, RadTextAlignment textAlignment)
        {
            if (paragraphProps.FlowDirection == FlowDirection.RightToLeft)
            {
                switch (textAlignment)
                {
                    case RadTextAlignment.Left:
                        return RadTextAlignment.Right;
                    case RadTextAlignment.Right:
                        return RadTextAlignment.Left;
                    default:
                        return textAlignment;
                }
            }

            return textAlignment;
        }

        /// <summary>
        /// Evaluates the paragraph's CSS against a cascade of the document style followed by the
        /// paragraph style and its BasedOn ancestors. The optional collection names default style
        /// bag properties the evaluator should disregard and is passed through unchanged.
        /// </summary>
        internal void SetParagraphPropertiesFromNode(INode node, Paragraph paragraph, IEnumerable<string> disregarderdDefaultStyleBagPropertiesCollection = null)
        {
            List<StyleDefinition> currentStyles = new List<StyleDefinition>();
            currentStyles.Add(document.Style);
            if (paragraph.Style != null)
            {
                StyleDefinition currStyle = paragraph.Style;

                while (currStyle != null)
                {
                    currentStyles.Add(currStyle);
                    currStyle = currStyle.BasedOn;
                }
            }

            // The delegate captures node and currentStyles, so FillParagraphProperties can stay
            // unaware of DOM nodes.
            EvaluateProperty eval = delegate(string propertyName, bool isPropertyInheriting, out PropertyEvaluationResult result, IEnumerable<string> disregarderdDefaultStyleBagProperties)
                                              {
                                                  return this.styleEvaluator.EvaluatePropertyValueOfElementWithStyle(node, propertyName, currentStyles, isPropertyInheriting, out result, disregarderdDefaultStyleBagProperties);
                                              };

            PropertyEvaluationResult propertyEvaluationResult;

            // A CSS direction value, inherited from ancestors, takes priority. The dir attribute
            // is consulted only when CSS gives no direction. Either way it is set before
            // FillParagraphProperties so alignment flipping sees it.
            if (this.styleEvaluator.EvaluatePropertyValue(node, "direction", true, out propertyEvaluationResult, null))
            {
                if (propertyEvaluationResult.Value.Equals("rtl"))
                {
                    paragraph.FlowDirection = FlowDirection.RightToLeft;
                }
            }
            else if (!string.IsNullOrEmpty(node.GetAttributeValue("dir")) && node.GetAttributeValue("dir").ToLower() == "rtl") //check old html export approach
            {
                paragraph.FlowDirection = FlowDirection.RightToLeft;
            }

            // The disregarded property names reach each evaluator call through the delegate
            // parameter.
            this.FillParagraphProperties(paragraph.ParagraphProperties, eval, disregarderdDefaultStyleBagPropertiesCollection);
        }

        /// <summary>
        /// Copies margins, indents, alignment, line height and background from evaluated CSS into
        /// paragraphProps. The same method fills node paragraphs, the default style and class-based
        /// styles, depending on the delegate passed in.
        /// </summary>
        private void FillParagraphProperties(ParagraphProperties paragraphProps, EvaluateProperty evalFunction, IEnumerable<string> disregarderdDefaultStyleBagPropertiesCollection = null)
        {
            PropertyEvaluationResult result;

            if (evalFunction("align", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                paragraphProps.TextAlignment = ConvertToProperTextAlignment(paragraphProps, this.ConvertToTextAligment(result.Value));
            }

            // text-align is evaluated after the legacy align attribute, so when both resolve the
            // CSS value wins.
            if (evalFunction("text-align", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                paragraphProps.TextAlignment = ConvertToProperTextAlignment(paragraphProps, this.ConvertToTextAligment(result.Value));
            }

            if (evalFunction("margin-left", false, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                paragraphProps.LeftIndent = result.ValueAsDouble;
            }

            // An explicit top margin switches off automatic spacing before. margin-bottom does the
            // same for spacing after.
            if (evalFunction("margin-top", false, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                paragraphProps.SpacingBefore = result.ValueAsDouble;
                paragraphProps.AutomaticSpacingBefore = false;
            }

            if (evalFunction("text-indent", false, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                paragraphProps.FirstLineIndent = result.ValueAsDouble;
            }

            if (evalFunction("margin-right", false, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                paragraphProps.RightIndent = result.ValueAsDouble;
            }

            if (evalFunction("margin-bottom", false, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                paragraphProps.SpacingAfter = result.ValueAsDouble;
                paragraphProps.AutomaticSpacingAfter = false;
            }

            // A line-height that evaluates to 0 is ignored.
            if (evalFunction("line-height", false, out result, disregarderdDefaultStyleBagPropertiesCollection) && result.ValueAsDouble != 0)
            {
                // Only a line-height with a unit other than percent or em gives Exact spacing. A
                // unitless, percent or em value gives Auto with the same numeric value, for
                // example line-height:1.5 gives Auto with LineSpacing 1.5.
                if (result.Unit.HasValue && result.Unit.Value != Unit.Percent && result.Unit.Value != Unit.EM)
                {
                    paragraphProps.LineSpacingType = LineSpacingType.Exact;
                }
                else
                {
                    paragraphProps.LineSpacingType = LineSpacingType.Auto;
                }

                paragraphProps.LineSpacing = result.ValueAsDouble;
            }

            // At paragraph level background-color becomes the paragraph background.
            // FillSpanProperties maps the same property to the highlight color.
            if (evalFunction("background-color", false, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                paragraphProps.Background = result.ValueAsColor;
            }
        }

        /// <summary>
        /// Pushes a synthetic style bag giving bold weight and the given font size.
        /// PushPredefinedStyleNode uses it for h1 to h6 only when HTML heading styles are disabled.
        /// </summary>
        private void PushHeaderFontStyle(INode node, double fontSize)
        {
            ElementStyleBag fontStyle = new ElementStyleBag(node);

            StyleClassPropertyDeclaration fontSizeDecl = new StyleClassPropertyDeclaration("font-size", fontSize);
            fontStyle.AddPropertyDeclaration(fontSizeDecl);

            StyleClassPropertyDeclaration fontWeightDecl = new StyleClassPropertyDeclaration("font-weight", FontWeights.Bold);
            fontStyle.AddPropertyDeclaration(fontWeightDecl);

            this.styleEvaluator.PushStyleNodeValue(fontStyle);
        }

        /// <summary>
        /// Rewrites Heading1 to Heading6 with fixed font sizes, Times New Roman, bold black text
        /// and fixed spacing. Each lookup result is used without a null check, so the repository
        /// must return all six definitions and their linked styles.
        /// </summary>
        private void ChangeDocumentHeadingAsHtmlStyles(RadDocument document)
        {
            StyleDefinition heading1Definition = document.StyleRepository.GetValueOrNull("Heading1", true);
            heading1Definition.LinkedStyle.SpanProperties.FontSize = 32;
            heading1Definition.LinkedStyle.SpanProperties.FontFamily = new FontFamily("Times New Roman");
            heading1Definition.LinkedStyle.SpanProperties.FontWeight = FontWeights.Bold;
            heading1Definition.LinkedStyle.SpanProperties.ForeColor = Colors.Black;
            heading1Definition.ParagraphProperties.LineSpacing = 1.18;
            heading1Definition.ParagraphProperties.SpacingAfter = 21;
            heading1Definition.ParagraphProperties.SpacingBefore = 0;
            heading1Definition.ParagraphProperties.LeftIndent = 0;
            heading1Definition.ParagraphProperties.RightIndent = 0;

            StyleDefinition heading2Definition = document.StyleRepository.GetValueOrNull("Heading2", true);
            heading2Definition.LinkedStyle.SpanProperties.FontSize = 24;
            heading2Definition.LinkedStyle.SpanProperties.FontFamily = new FontFamily("Times New Roman");
            heading2Definition.LinkedStyle.SpanProperties.FontWeight = FontWeights.Bold;
            heading2Definition.LinkedStyle.SpanProperties.ForeColor = Colors.Black;
            heading2Definition.ParagraphProperties.LineSpacing = 1.18;
            heading2Definition.ParagraphProperties.SpacingAfter = 19;
            heading2Definition.ParagraphProperties.SpacingBefore = 19;
            heading2Definition.ParagraphProperties.LeftIndent = 0;
            heading2Definition.ParagraphProperties.RightIndent = 0;

            StyleDefinition heading3Definition = document.StyleRepository.GetValueOrNull("Heading3", true);
            heading3Definition.LinkedStyle.SpanProperties.FontSize = 19;
            heading3Definition.LinkedStyle.SpanProperties.FontFamily = new FontFamily("Times New Roman");
            heading3Definition.LinkedStyle.SpanProperties.FontWeight = FontWeights.Bold;
            heading3Definition.LinkedStyle.SpanProperties.ForeColor = Colors.Black;
            heading3Definition.ParagraphProperties.LineSpacing = 1.18;
            heading3Definition.ParagraphProperties.SpacingAfter = 18;
            heading3Definition.ParagraphProperties.SpacingBefore = 18;
            heading3Definition.ParagraphProperties.LeftIndent = 0;
            heading3Definition.ParagraphProperties.RightIndent = 0;

            StyleDefinition heading4Definition = document.StyleRepository.GetValueOrNull("Heading4", true);
            heading4Definition.LinkedStyle.SpanProperties.FontSize = 16;
            heading4Definition.LinkedStyle.SpanProperties.FontFamily = new FontFamily("Times New Roman");
            heading4Definition.LinkedStyle.SpanProperties.FontWeight = FontWeights.Bold;
            heading4Definition.LinkedStyle.SpanProperties.ForeColor = Colors.Black;
            heading4Definition.LinkedStyle.SpanProperties.FontStyle = FontStyles.Normal;
            heading4Definition.ParagraphProperties.LineSpacing = 1.18;
            heading4Definition.ParagraphProperties.SpacingAfter = 21;
            heading4Definition.ParagraphProperties.SpacingBefore = 21;
            heading4Definition.ParagraphProperties.LeftIndent = 0;
            heading4Definition.ParagraphProperties.RightIndent = 0;

            StyleDefinition heading5Definition = document.StyleRepository.GetValueOrNull("Heading5", true);
            heading5Definition.LinkedStyle.SpanProperties.FontSize = 13;
            heading5Definition.LinkedStyle.SpanProperties.FontFamily = new FontFamily("Times New Roman");
            heading5Definition.LinkedStyle.SpanProperties.FontWeight = FontWeights.Bold;
            heading5Definition.LinkedStyle.SpanProperties.ForeColor = Colors.Black;
            heading5Definition.ParagraphProperties.LineSpacing = 1.18;
            heading5Definition.ParagraphProperties.SpacingAfter = 22;
            heading5Definition.ParagraphProperties.SpacingBefore = 22;
            heading5Definition.ParagraphProperties.LeftIndent = 0;
            heading5Definition.ParagraphProperties.RightIndent = 0;

            StyleDefinition heading6Definition = document.StyleRepository.GetValueOrNull("Heading6", true);
            heading6Definition.LinkedStyle.SpanProperties.FontSize = 11;
            heading6Definition.LinkedStyle.SpanProperties.FontFamily = new FontFamily("Times New Roman");
            heading6Definition.LinkedStyle.SpanProperties.FontWeight = FontWeights.Bold;
            heading6Definition.LinkedStyle.SpanProperties.ForeColor = Colors.Black;
            heading6Definition.LinkedStyle.SpanProperties.FontStyle = FontStyles.Normal;
            heading6Definition.ParagraphProperties.LineSpacing = 1.18;
            heading6Definition.ParagraphProperties.SpacingAfter = 24;
            heading6Definition.ParagraphProperties.SpacingBefore = 24;
            heading6Definition.ParagraphProperties.LeftIndent = 0;
            heading6Definition.ParagraphProperties.RightIndent = 0;
        }

        /// <summary>
        /// Clamps value into the keyword table. For example 2 + 5 = 7 gives "xx-large", and 2 - 4 =
        /// -2 gives "xx-small".
        /// </summary>
        internal string GetCssRelativeFontSize(int value)
        {
            if (value < 0)
            {
                return HtmlDocumentImporter.CssRelativeFontSizes[0];
            }
            else if (value > HtmlDocumentImporter.CssRelativeFontSizes.Length - 1)
            {
                return HtmlDocumentImporter.CssRelativeFontSizes[HtmlDocumentImporter.CssRelativeFontSizes.Length - 1];
            }
            else
            {
                return HtmlDocumentImporter.CssRelativeFontSizes[value];
            }
        }

        /// <summary>
        /// An a element with a name attribute becomes a bookmark even if it also has href. An a
        /// element with neither attribute leaves innerAction uncalled, so its content is not
        /// imported.
        /// </summary>
        private void ProcessAnnotationsForNode(INode node, Action innerAction)
        {
            if (node.GetAttributeValue("name") != null)
            {
                this.ProcessBookmarkNode(node, innerAction);
            }
            else if (node.GetAttributeValue("href") != null)
            {
                this.ProcessHyperlinkNode(node, innerAction);
            }
        }

        /// <summary>
        /// The start marker is added before the children are processed and the end marker after.
        /// Both go into the paragraph object obtained before the children ran.
        /// </summary>
        private void ProcessBookmarkNode(INode node, Action innerAction)
        {
            BookmarkRangeEnd rangeEnd = new BookmarkRangeEnd();
            // The start is created from the end so the two are paired.
            BookmarkRangeStart rangeStart = (BookmarkRangeStart)rangeEnd.CreatePairedStart();
            rangeStart.Name = node.GetAttributeValue("name");

            Paragraph paragraph = GetParagraphForContent(node);
            paragraph.Inlines.Add(rangeStart);
            innerAction();
            paragraph.Inlines.Add(rangeEnd);
        }

        /// <summary>
        /// href values starting with "#" become in-document anchors with the "#" removed, so
        /// "#intro" navigates to "intro". Everything else is kept as an external URI. The target
        /// attribute is converted by HtmlHelper in both cases.
        /// </summary>
        private void ProcessHyperlinkNode(INode node, Action innerAction)
        {
            HyperlinkRangeEnd rangeEnd = new HyperlinkRangeEnd();
            HyperlinkRangeStart rangeStart = (HyperlinkRangeStart)rangeEnd.CreatePairedStart();

            string attrValue = node.GetAttributeValue("href");
            HyperlinkTargets target = HtmlHelper.StringToHyperlinkTarget(node.GetAttributeValue("target"));

            if (attrValue.StartsWith("#"))
            {
                rangeStart.HyperlinkInfo = new HyperlinkInfo()
                {
                    IsAnchor = true,
                    NavigateUri = attrValue.Substring(1),
                    Target = target
                };
            }
            else
            {
                rangeStart.HyperlinkInfo = new HyperlinkInfo()
                {
                    IsAnchor = false,                   
                    NavigateUri = attrValue,
                    Target = target
                };
            }

            // Like the bookmark, the range start is placed before the child content and the range
            // end after it, in the same paragraph object.
            Paragraph paragraph = GetParagraphForContent(node);
            paragraph.Inlines.Add(rangeStart);
            innerAction();
            paragraph.Inlines.Add(rangeEnd);
        }

        /// <summary>
        /// Lets FillSpanProperties and FillParagraphProperties read values either through a node's
        /// cascade or straight from a declaration collection when building styles.
        /// </summary>
        private delegate bool EvaluateProperty(string propertyName, bool isPropertyInheriting, out PropertyEvaluationResult result, IEnumerable<string> disregarderdDefaultStyleBagProperties);

        /// <summary>
        /// Resolves a CSS font-family value to a font. A FontFamily value is used directly. A
        /// string is first matched against registered fonts, and then wrapped in a new FontFamily.
        /// If the result is still not registered, FontSubstituting is raised with Arial as the
        /// proposed substitute, and the handler's final choice is returned.
        /// </summary>
        private FontFamily GetFontFamily(object value)
        {
            FontFamily fontFamily = null;

            if (value is FontFamily)
            {
                fontFamily = value as FontFamily;
            }
            else
            {
                // A null value becomes an empty name, which GetRegisteredFontFamily accepts
                // because its guard only rejects null.
                string fontFamilyName = (string)value ?? string.Empty;
                var registeredFont = this.GetRegisteredFontFamily(fontFamilyName);
                if (registeredFont != null)
                {
                    return registeredFont;
                }

                // No registered match was found, so the whole string, commas included, becomes the
                // family name checked below.
                fontFamily = new FontFamily(fontFamilyName);
            }

            if (FontManager.HasRegisteredFontFamily(fontFamily))
            {
                return fontFamily;
            }

            var defaultFontFamily = new FontFamily("Arial");

            FontSubstitutingEventArgs eventArgs = new FontSubstitutingEventArgs(fontFamily.Source, defaultFontFamily);

            importSettings.OnFontSubstituting(eventArgs);

            return eventArgs.SubstitutionFontFamily;
        }

        /// <summary>
        /// Walks the comma-separated names in order and returns the first registered font whose
        /// Source equals the trimmed name, ignoring case. For "Foo, Verdana" with Verdana
        /// registered, Verdana is returned. Returns null when no name matches.
        /// </summary>
        private FontFamily GetRegisteredFontFamily(string fontFamilyName)
        {
            Guard.ThrowExceptionIfNull(fontFamilyName, "fontFamilyName");

            string[] nameParts = fontFamilyName.Split(new[] { FontFamilySeparator }, StringSplitOptions.None);

            IEnumerable<string> names = nameParts.Select(s => s.Trim());

            RegisteredFonts registeredFonts = FontManager.GetRegisteredFonts();
            foreach (string name in names)
            {
                foreach (FontFamilyInfo fontFamily in registeredFonts)
                {
                    if (string.Compare(fontFamily.Source, name, StringComparison.InvariantCultureIgnoreCase) == 0)
                    {
                        return fontFamily;
                    }
                }
            }

            return null;
        }

        internal static BorderStyle? ConvertToBorderStyle (object obj)
        {
            if ( obj is BorderStyle )
            {
                return (BorderStyle)obj;
            }
            else if ( obj is String )
            {
                return HtmlHelper.StringToBorderStyle ((string)obj);
            }

            return null;

        }

        /// <summary>
        /// Case-insensitive. Only "italic" and "normal" are recognised, and any other value, such
        /// as "oblique", gives null.
        /// </summary>
        internal static FontStyle? ConvertToFontStyle(string value)
        {
            if (string.CompareOrdinal(value.ToLower(), "italic") == 0)
            {
                return FontStyles.Italic;
            }
            else if (string.CompareOrdinal(value.ToLower(), "normal") == 0)
            {
                return FontStyles.Normal;
            }

            return null;
        }

        /// <summary>
        /// String values go through the string overload, and unrecognised strings fall back to
        /// Normal. Other values, such as the FontStyles.Italic that PushPredefinedStyleNode pushes
        /// for i and em, are cast directly.
        /// </summary>
        private FontStyle ConvertToFontStyle(object value)
        {
            if (value.GetType() == typeof(string))
            {
                string strValue = (string)value;
                var fontStyle = ConvertToFontStyle(strValue);
                if (fontStyle.HasValue)
                {
                    return fontStyle.Value;
                }

                return FontStyles.Normal;
            }
            else
            {
                return (FontStyle)value;
            }
        }

        /// <summary>
        /// Case-insensitive keyword mapping. "lighter" gives Medium and "bolder" gives SemiBold.
        /// Numeric weights such as "700" give null.
        /// </summary>
        internal static FontWeight? ConvertToFontWeight(string strValue)
        {
            if (string.CompareOrdinal(strValue.ToLower(), "bold") == 0)
            {
                return FontWeights.Bold;
            }
            else if (string.CompareOrdinal(strValue.ToLower(), "normal") == 0)
            {
                return FontWeights.Normal;
            }
            else if (string.CompareOrdinal(strValue.ToLower(), "lighter") == 0)
            {
                return FontWeights.Medium;
            }
            else if (string.CompareOrdinal(strValue.ToLower(), "bolder") == 0)
            {
                return FontWeights.SemiBold;
            }

            return null;
        }

        /// <summary>
        /// Unlike the static overload, only "bold" in any case is recognised. Every other string,
        /// including "700" or "bolder", gives Normal. Non-string values are cast, which is how
        /// FontWeights.Bold pushed for b, strong and th arrives.
        /// </summary>
        private FontWeight ConvertToFontWeight(object value)
        {
            if (value.GetType() == typeof(string))
            {
                string strValue = (string)value;
                if (strValue.ToLower() == "bold")
                {
                    return FontWeights.Bold;
                }
                else
                {
                    return FontWeights.Normal;
                }
            }
            else
            {
                return (FontWeight)value;
            }
        }

        /// <summary>
        /// Applies a parsed CSS length to currentValue. Percent and em scale currentValue and
        /// return false, for example 16 with "50" percent gives 8 and with "2" em gives 32. mm, cm,
        /// in and pt multiply currentValue by the converted dip amount and return true. Every other
        /// unit, or a value that fails to parse, falls through to the code after the switch.
        /// </summary>
        internal static bool ConvertUnit(Unit unit, string value, ref double currentValue)
        {
            
            switch (unit)
            {
                
                case Unit.None:
                    break;
                case Unit.Percent:
                    double percentage;
                    if (double.TryParse(value, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out percentage))
                    {
                        currentValue *= percentage / 100;                        
                        return false;
                    }
                    break;
                case Unit.EM:
                    double emValue;
                    if (double.TryParse(value, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out emValue))
                    {
                        currentValue *= emValue;
                        return false;
                    }
                    break;
                case Unit.EX:
                    break;
                case Unit.PX:
                    break;
                case Unit.GD:
                    break;
                case Unit.REM:
                    break;
                case Unit.VW:
                    break;
                case Unit.VH:
                    break;
                case Unit.VM:
                    break;
                case Unit.CH:
                    break;
                case Unit.MM:
                    double mmValue;
                    if ( double.TryParse( value, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out mmValue ) )
                    {
                        currentValue *= Telerik.WinForms.Documents.Model.Unit.MmToDip( mmValue );
                        return true;
                    }
                    break;
                case Unit.CM:
                    double cmValue;
                    if ( double.TryParse( value, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out cmValue ) )
                    {
                        currentValue *= Telerik.WinForms.Documents.Model.Unit.CmToDip( cmValue );
                        return true;
                    }
                    break;
                case Unit.IN:
                    double inValue;
                    if ( double.TryParse( value, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out inValue ) )
                    {
                        currentValue *= Telerik.WinForms.Documents.Model.Unit.InchToDip( inValue );
                        return true;
                    }
                    break;
                case Unit.PT:
                    double ptValue;
                    if ( double.TryParse( value, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out ptValue ) )
                    {
                        currentValue *= Telerik.WinForms.Documents.Model.Unit.PointToDip( ptValue );
                        return true;
                    }
                    break;
                case Unit.PC:
                    break;
                case Unit.DEG:
                    break;
                case Unit.GRAD:
                    break;
                case Unit.RAD:
                    break;
                case Unit.TURN:
                    break;
                case Unit.MS:
                    break;
                case Unit.S:
                    break;
                case Unit.Hz:
                    break;
                case Unit.kHz:
                    break;
            }
            // Fallback: a parsable value replaces currentValue outright, so px "12" gives 12. An
            // unparsable value leaves currentValue unchanged, and the method still returns true.
            double absValuesAreInDips;
            if (double.TryParse(value, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out absValuesAreInDips))
            {
                currentValue = absValuesAreInDips;
            }
            return true;
        }

        /// <summary>
        /// Strings map to a single underline only when they equal "underline" in any case, and
        /// otherwise to null. Non-string values are cast to LineDecoration.
        /// </summary>
        private LineDecoration ConvertToUnderlineDecoration(object value)
        {
            if (value.GetType() == typeof(string))
            {
                string strValue = (string)value;
                if (strValue.ToLower() == "underline")
                {
                    return UnderlineTypes.Line;
                }
                else
                {
                    return null;
                }
            }
            else
            {
                return (LineDecoration)value;
            }
        }

        /// <summary>
        /// Case-insensitive. right, center and justify are recognised, and any other string,
        /// including left, start or an unknown keyword, gives Left. Non-string values are cast.
        /// </summary>
        private RadTextAlignment ConvertToTextAligment(object value)
        {
            if (value.GetType() == typeof(string))
            {
                string strValue = (string)value;
                if (strValue.ToLower() == "right")
                {
                    return RadTextAlignment.Right;
                }
                else if (strValue.ToLower() == "center")
                {
                    return RadTextAlignment.Center;
                }
                else if (strValue.ToLower() == "justify")
                {
                    return RadTextAlignment.Justify;
                }
                else
                {
                    return RadTextAlignment.Left;
                }
            }
            else
            {
                return (RadTextAlignment)value;
            }
        }

        /// <summary>
        /// Creates a span for a text node. The span style comes from the evaluator. Formatting is
        /// evaluated on the text node's parent element, because the styles belong to the element,
        /// against a cascade of the document style, the span's style chain and the paragraph's
        /// style chain.
        /// </summary>
        internal Span CreateSpanFromTextNode(INode childNode, Paragraph paragraph, IEnumerable<string> disregarderdDefaultStyleBagPropertiesCollection = null)
        {
            Span span = new Span();

            this.SetSpanStyleFromNode(span);

            // The node value is used as the text without any trimming or whitespace collapsing in
            // this method.
            span.Text = childNode.NodeValue;

            var currentStyles = GetActiveSpanStyles(span, paragraph);
            EvaluateProperty eval = delegate(string propertyName, bool isPropertyInheriting, out PropertyEvaluationResult result, IEnumerable<string> disregarderdDefaultStyleBagProperties)
                                              {
                                                  return this.styleEvaluator.EvaluatePropertyValueOfElementWithStyle(childNode.ParentNode, propertyName, currentStyles, isPropertyInheriting, out result, disregarderdDefaultStyleBagProperties);
                                              };

            this.FillSpanProperties(span.SpanProperties, eval, disregarderdDefaultStyleBagPropertiesCollection);

            return span;
        }

        /// <summary>
        /// Copies colour, font, decoration, baseline and size from evaluated CSS into spanProps.
        /// </summary>
        private void FillSpanProperties(SpanProperties spanProps, EvaluateProperty evalFunction, IEnumerable<string> disregarderdDefaultStyleBagPropertiesCollection = null)
        {
            PropertyEvaluationResult result;

            if (evalFunction("color", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                spanProps.ForeColor = result.ValueAsColor;
            }

            // At span level background-color becomes the highlight colour, not a background.
            if (evalFunction("background-color", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                spanProps.HighlightColor = result.ValueAsColor;
            }

            // font-family values go through GetFontFamily, which may raise FontSubstituting for
            // unregistered fonts.
            if (evalFunction("font-family", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                spanProps.FontFamily = this.GetFontFamily(result.Value);
            }

            if (evalFunction("font-style", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                spanProps.FontStyle = this.ConvertToFontStyle(result.Value);
            }

            if (evalFunction("font-weight", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                spanProps.FontWeight = this.ConvertToFontWeight(result.Value);
            }

            // A string value applies only when it is exactly "underline". Other strings leave the
            // decoration unchanged. Non-string values such as UnderlineTypes.Line, pushed for u
            // elements, are assigned directly.
            if (evalFunction("text-decoration-underline", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                if (result.Value.GetType() == typeof(string))
                {
                    string value = (string)result.Value;
                    if (value == "underline")
                    {
                        spanProps.UnderlineDecoration = this.ConvertToUnderlineDecoration((string)result.Value);
                    }
                }
                else
                {
                    spanProps.UnderlineDecoration = (LineDecoration)result.Value;
                }
            }

            // Only the string "line-through", which PushPredefinedStyleNode pushes for s and
            // strike, turns strikethrough on. Non-string values are ignored.
            if (evalFunction("text-decoration-strikethrough", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                if (result.Value.GetType() == typeof(string))
                {
                    string value = (string)result.Value;
                    if (value == "line-through")
                    {
                        spanProps.Strikethrough = true;
                    }
                }
            }

            // "sub" and "super" strings set the baseline. Other strings such as "middle" are
            // ignored. Non-string values, as pushed for sub and sup, are cast to
            // BaselineAlignment.
            if (evalFunction("vertical-align", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                if (result.Value.GetType() == typeof(string))
                {
                    string value = (string)result.Value;
                    if (value == "sub")
                    {
                        spanProps.BaselineAlignment = BaselineAlignment.Subscript;
                    }
                    else if (value == "super")
                    {
                        spanProps.BaselineAlignment = BaselineAlignment.Superscript;
                    }
                }
                else
                {
                    spanProps.BaselineAlignment = (BaselineAlignment)result.Value;
                }
            }

            //should be after <font size="1">
            if (evalFunction("font-size", true, out result, disregarderdDefaultStyleBagPropertiesCollection))
            {
                // Captured before any assignment, so "larger" and "smaller" step 3 up or down from
                // the span's current size. For example, 16 becomes 19 for larger.
                double currentFontSize = spanProps.FontSize;
                if (result.Value.GetType() == typeof(string))
                {
                    string value = (string)result.Value;

                    // Size keywords map by index into AbsoluteFontSizes, ignoring case. For
                    // example "medium" gives 18 and "large" gives 24.
                    if (String.Compare(value, CssRelativeFontSizes[0], StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = AbsoluteFontSizes[0];
                    }
                    else if (String.Compare(value, CssRelativeFontSizes[1], StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = AbsoluteFontSizes[1];
                    }
                    else if (String.Compare(value, CssRelativeFontSizes[2], StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = AbsoluteFontSizes[2];
                    }
                    else if (String.Compare(value, CssRelativeFontSizes[3], StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = AbsoluteFontSizes[3];
                    }
                    else if (String.Compare(value, CssRelativeFontSizes[4], StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = AbsoluteFontSizes[4];
                    }
                    else if (String.Compare(value, CssRelativeFontSizes[5], StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = AbsoluteFontSizes[5];
                    }
                    else if (String.Compare(value, CssRelativeFontSizes[6], StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = AbsoluteFontSizes[6];
                    }
                    else if (string.Compare(value, "larger", StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = currentFontSize + 3;
                    }
                    else if (string.Compare(value, "inherit", StringComparison.OrdinalIgnoreCase) == 0)
                    {
                    }
                    else if (string.Compare(value, "smaller", StringComparison.OrdinalIgnoreCase) == 0)
                    {
                        spanProps.FontSize = currentFontSize - 3;
                    }
                    else
                    {
                        // Any other string is parsed as an invariant-culture number. A value that
                        // fails to parse, such as "12px", leaves the size unchanged.
                        double doubleValue;
                        if (double.TryParse(value, NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out doubleValue))
                        {
                            spanProps.FontSize = doubleValue;
                        }
                    }
                }
                else
                {
                    // Non-string values, such as the double pushed by PushHeaderFontStyle, are
                    // unboxed as double.
                    spanProps.FontSize = (double)result.Value;
                }
            }
        }

        /// <summary>
        /// Builds the cascade in this order: document style, then the span style and its BasedOn
        /// ancestors, then the paragraph style and its ancestors. A null span or paragraph style
        /// just contributes nothing.
        /// </summary>
        private List<StyleDefinition> GetActiveSpanStyles(Span span, Paragraph paragraph)
        {
            var currentStyles = new List<StyleDefinition>();
            currentStyles.Add(document.Style);
            StyleDefinition currStyle = span.Style;

            while (currStyle != null)
            {
                currentStyles.Add(currStyle);
                currStyle = currStyle.BasedOn;
            }

            currStyle = paragraph.Style;

            while (currStyle != null)
            {
                currentStyles.Add(currStyle);
                currStyle = currStyle.BasedOn;
            }

            return currentStyles;
        }

        /// <summary>
        /// Leaves the span style unset when the evaluator reports no current character style.
        /// </summary>
        private void SetSpanStyleFromNode(Span span)
        {
            StyleDefinition currStyle = this.styleEvaluator.GetCurrentCharacterStyle();

            if (currStyle != null)
            {
                span.Style = currStyle;
            }
        }


        /// <summary>
        /// Imports one DOM node and, through its handler, all of its descendants. The node's
        /// evaluator scope opens before the node is handled and closes with the Pop after it, so
        /// its styles apply while its descendants are processed.
        /// </summary>
        private void ProcessNode(INode node)
        {
            if (NodeTypesToSkip.Contains(node.NodeType))
            {
                return;
            }

            styleEvaluator.PushNewNodeBegin(node);

            // Tag-implied formatting, such as bold for b or blue underline for links, is pushed
            // before the node's own style.
            PushPredefinedStyleNode(node);
            styleEvaluator.PushNodeStyle(node);

            // Both code block importers are created for every node that gets past the skip check,
            // whether or not the node is a code snippet.
            CodeBlockImporter codeBlockImporter = new CodeBlockImporter(this);
            RadEditorCodeBlockImporter radEditorCodeBlockImporter = new RadEditorCodeBlockImporter(this);

            // The dispatch is wrapped in a delegate so annotation handling can put bookmark or
            // hyperlink markers around whatever the node produces.
            Action action = delegate()
            {
                if (NodeIsContentNode(node))
                {
                    ProcessContentNode(node);
                }
                else
                {
                    // The list check comes before the paragraph check because ul, ol and li also
                    // carry the Paragraph flag. An li with no list-style-type of its own falls
                    // through to ProcessParagraphNode.
                    if ( GetNodeNumberingFormat ( this.styleEvaluator, node ).HasValue )
                    {
                        ProcessListNode ( node );
                    }
                    else if ( NodeIsParagraph ( node ) )
                    {
                        ProcessParagraphNode ( node );
                    }
                    else if ( NodeIsRadEditorCodeSnippet( node ) )
                    {
                        // The reCodeBlock check runs before the generic code block check, so a
                        // node matching both goes to the first importer.
                        radEditorCodeBlockImporter.Import ( node );
                    }
                    else if ( NodeIsCodeSnippet( node ) )
                    {
                        codeBlockImporter.Import ( node );
                    }
                    else if ( NodeIsTable ( node ) )
                    {
                        ProcessTableNode ( node );
                    }
                    else
                    {
                        ProcessGenericNode ( node );
                    }
                }
            };

            // For a elements the annotation handler decides whether the delegate runs at all.
            if (NodeIsAnnotation(node))
            {
                this.ProcessAnnotationsForNode(node, action);
            }
            else
            {
                action();
            }

            styleEvaluator.Pop();
        }

        /// <summary>
        /// Handles elements that are neither lists, paragraphs, code blocks nor tables, such as
        /// body, div, span and unknown tags, by processing their children in a child state. Block
        /// elements also break the flow around their content. For example,
        /// "&lt;div&gt;a&lt;/div&gt;b" gives "a", a line break, then "b".
        /// </summary>
        private void ProcessGenericNode(INode node)
        {
            if (NodeIsBlockElement(node))
            {
                // A block element right after a closed paragraph opens a fresh paragraph styled
                // from this node.
                if (this.CurrentState.IsAfterParagraph)
                {
                    this.AddBlock(this.CreateParagraphFromNode(node));
                    this.CurrentState.IsAfterParagraph = false;
                }
                else if (this.CurrentBlock is Paragraph)
                {
                    Paragraph paragraph = (Paragraph)this.CurrentBlock;

                    // Inside an open paragraph, a block element starts on a new line when the
                    // paragraph already has content or a block just ended.
                    if (this.CurrentState.IsAfterBlock || paragraph.Inlines.Count > 0)
                    {
                        paragraph.Inlines.Add(new Break(BreakType.LineBreak));
                        this.CurrentState.IsAfterBlock = false;
                    }
                }
            }

            PushState();

            foreach (INode childNode in node.Children())
            {
                ProcessNode(childNode);
            }
            // IsAfterParagraph is read from the child state before it is popped, so a paragraph
            // closed by the last child still counts in the parent.
            bool isAfterParagraph = this.CurrentState.IsAfterParagraph;
            PopState();

            this.CurrentState.IsAfterParagraph = isAfterParagraph;
            // Marks that a block element just ended, so the next content node begins with a line
            // break. Inline elements clear the flag.
            this.CurrentState.IsAfterBlock = NodeIsBlockElement(node);         
        }

        /// <summary>
        /// Builds the level style for a list node. The start attribute gives the starting number,
        /// and a missing or non-numeric value leaves it at 1. The indent is 48 + level × 24, so
        /// level 0 gives 48 and level 2 gives 96. Bullets use the first-level bullet symbol in the
        /// Symbol font. Numbered levels use "{level}.", for example "{1}." at level 1.
        /// </summary>
        private ListLevelStyle CreateListLevel(INode node, DocumentList list, int level)
        {
            var levelStyle = new ListLevelStyle();

            int startingIndex = 1;
            if (node.HasAttributes())
            {
                string attribute = node.GetAttributeValue("start");
                int index;
                if (int.TryParse(attribute, out index))
                {
                    startingIndex = index;
                }
            }
            levelStyle.StartingIndex = startingIndex;
            // Callers only reach this for nodes that have a numbering format. A null result would
            // make this cast throw.
            levelStyle.NumberingFormat = (ListNumberingFormat)GetNodeNumberingFormat(styleEvaluator, node);

            levelStyle.Indent = 48 + (level) * 24;
            if ( levelStyle.NumberingFormat == ListNumberingFormat.Bullet )
            {
                levelStyle.LevelText = DefaultListStyles.FirstLevelBulletSymbol;
                levelStyle.FontFamily = new FontFamily("Symbol");
            }
            else
            {
                levelStyle.LevelText = "{" + level + "}.";
            }
            return levelStyle;
        }

        /// <summary>
        /// Picks the bulleted or numbered default style from the node's numbering format, then
        /// replaces level 0 with the node-specific level style.
        /// </summary>
        private DocumentList CreateList(INode node)
        {
            DocumentList list;
            if (GetNodeNumberingFormat(this.styleEvaluator, node) == ListNumberingFormat.Bullet)
            {
                list = new DocumentList(new ListStyle(DefaultListStyles.Bulleted), document);
            }
            else
            {
                list = new DocumentList(new ListStyle(DefaultListStyles.Numbered), document);
            }

            list.Style.Levels[0] = this.CreateListLevel(node, list, 0);

            
            return list;
        }

        /// <summary>
        /// Opens or extends a list for a ul, ol or other node with a list-style-type. Only li
        /// children are processed, so text or nested lists placed directly under the list node are
        /// skipped. For
        /// "&lt;ul&gt;&lt;li&gt;a&lt;ol&gt;&lt;li&gt;b&lt;/li&gt;&lt;/ol&gt;&lt;/li&gt;&lt;/ul&gt;",
        /// the ul creates a bullet list at level 0, and the ol, reached through the li's paragraph,
        /// sets level 1 to decimal with indent 72 on the same list.
        /// </summary>
        private void ProcessListNode(INode node)
        {
            this.PushState();
            bool isOwnedListItem = false;

            // Outermost list: a new DocumentList with one unused flag per level, nesting reset to
            // 0. This call owns the entry.
            if (this.listStack.Count == 0)
            {
                DocumentList list = this.CreateList(node);

                var levelsStyles = new bool[list.Style.Levels.Count];
                this.listStack.Push(new Tuple<DocumentList, bool[]>(list, levelsStyles));
                listLevel = 0;

                isOwnedListItem = true;
            }
            else
            {
                var listAndLevelIndex = listStack.Peek();
                // Nested list: it goes one level deeper in the list already on top of listStack.
                listLevel += 1;

                var levelStyle = this.CreateListLevel(node, listAndLevelIndex.Item1, listLevel);

                // That level was already set by an earlier nested list. A different level style
                // here must not change paragraphs already placed, so a separate list is started
                // from the current list's style with this level replaced.
                if (listAndLevelIndex.Item2[listLevel])
                {
                    if (!levelStyle.Equals(listAndLevelIndex.Item1.Style.Levels[listLevel]))
                    {
                        DocumentList list2 = new DocumentList(new ListStyle(listAndLevelIndex.Item1.Style), document);
                        // The flags are cloned so marking the level in the new list does not
                        // change the outer entry's flags.
                        var levels = (bool[])listAndLevelIndex.Item2.Clone();
                        levels[this.listLevel] = true;
                        list2.Style.Levels[this.listLevel] = levelStyle;
                        this.listStack.Push(new Tuple<DocumentList, bool[]>(list2, levels));

                        isOwnedListItem = true;
                    }
                }
                else
                {
                    // First use of this level: the level style is written into the shared list and
                    // the level is marked as used.
                    if (!levelStyle.Equals(listAndLevelIndex.Item1.Style.Levels[listLevel]))
                    { 
                        listAndLevelIndex.Item1.Style.Levels[listLevel] = levelStyle;
                    }
                    listAndLevelIndex.Item2[listLevel] = true;
                }
            }

            foreach (INode childNode in node.Children())
            {
                if (NodeIsListItem(childNode))
                {
                    this.PushState();
                    // The first paragraph created while processing this li joins the list at the
                    // current listLevel.
                    this.shouldAddToList = true;
                    this.ProcessNode(childNode);
                    this.PopState();
                }
            }

            this.PopState();
            // Set on the parent's state after the pop, so content after the list opens a new
            // paragraph.
            this.CurrentState.IsAfterParagraph = true;
            // The outermost list leaves listLevel at -1. The next outermost list resets it to 0
            // when it starts.
            this.listLevel -= 1;

            // Only entries pushed by this call are popped. A nested list that reused the outer
            // entry leaves it in place.
            if ( isOwnedListItem )
            {
                listStack.Pop();
            }
            // Clears a flag left set by an li whose content never produced a paragraph, so it
            // cannot leak into later paragraphs.
            this.shouldAddToList = false;
        }

        /// <summary>
        /// Appends a new paragraph for node. If the current block is an empty paragraph, it is
        /// removed and replaced. When that empty paragraph was in a list, the replacement takes its
        /// list place, properties and style. This way "&lt;li&gt;&lt;p&gt;x&lt;/p&gt;&lt;/li&gt;"
        /// gives one listed paragraph, not an empty listed one followed by an unlisted one.
        /// </summary>
        private void OpenParagraph(INode node)
        {
            Paragraph currParagraph = this.CurrentBlock as Paragraph;
            bool isParagraphInList = false;

            if (currParagraph != null && currParagraph.Inlines.Count == 0)
            {
                if (currParagraph.IsInList)
                {
                    this.shouldAddToList = true;
                    isParagraphInList = true;
                }
                currParagraph.Remove();
            }

            Paragraph paragraph = this.CreateParagraphFromNode(node);

            // The list id, level and style name just assigned to the new paragraph are saved, then
            // restored after copying properties from the removed paragraph, so the copy cannot
            // undo the list membership.
            if (currParagraph != null && isParagraphInList)
            {
                int listId = paragraph.ListId;
                int listLevel = paragraph.ListLevel;
                string styleName = paragraph.StyleName;

                paragraph.CopyPropertiesFrom(currParagraph);

                // A non-default style on the removed paragraph, such as one from the li's class,
                // wins over the new paragraph's style.
                if (currParagraph.StyleName != RadDocumentDefaultStyles.NormalWebStyleName)
                {
                    styleName = currParagraph.StyleName;
                }

                paragraph.ListId = listId;
                paragraph.ListLevel = listLevel;
                paragraph.StyleName = styleName;
            }

            this.AddBlock(paragraph);
            this.CurrentState.IsAfterParagraph = false;
            this.CurrentState.IsAfterBlock = false;
        }

        /// <summary>
        /// Opens a paragraph and processes the children into it. Comment children can carry UI
        /// container markers. Children between a start and end marker are serialised to HTML
        /// instead of imported, and at the end marker the text is offered to the importing event.
        /// Other comments are dropped.
        /// </summary>
        private void ProcessParagraphNode(INode node)
        {
            this.OpenParagraph(node);

            bool collectContent = false;
            string inlineUiContainerType = null;
            StringBuilder htmlContent = new StringBuilder();

            foreach (INode child in node.Children())
            {
                if (child.NodeType == NodeType.COMMENT_NODE)
                {
                    if (child.NodeValue.StartsWith(HtmlFormatProvider.INLINE_UI_CONTAINER_START_MARKER))
                    {
                        collectContent = true;
                        // The container type name is the part of the comment after the start
                        // marker.
                        inlineUiContainerType = child.NodeValue.Substring(HtmlFormatProvider.INLINE_UI_CONTAINER_START_MARKER.Length);
                    }
                    else if (child.NodeValue == HtmlFormatProvider.INLINE_UI_CONTAINER_END_MARKER)
                    {
                        string nodeHtml = htmlContent.ToString();
                        var paragraph = this.GetParagraphForContent(child);

                        InlineUIContainerImportingEventArgs e = new InlineUIContainerImportingEventArgs(inlineUiContainerType, nodeHtml, paragraph);
                        // A handler may set Handled to take over. The importer then adds nothing
                        // for this container.
                        this.importSettings.OnInlineUIContainerImporting(e);
                        if (!e.Handled)
                        {
                            // Otherwise an empty InlineUIContainer is added and the Imported event
                            // passes it with the collected HTML so a handler can fill it. Any
                            // exception from this step is swallowed, and the next statements still
                            // reset the collection state.
                            try
                            {
                                var container = new InlineUIContainer();
                                paragraph.Inlines.Add(container);
                                this.importSettings.OnInlineUIContainerImported(new InlineUIContainerImportedEventArgs(inlineUiContainerType, nodeHtml, container));
                            }
                            catch
                            {
                            }
                        }

                        collectContent = false;
                        inlineUiContainerType = null;
                        htmlContent.Clear();
                    }
                    else if (child.NodeValue.StartsWith(HtmlFormatProvider.FLOATING_UI_CONTAINER_START_MARKER))
                    {
                        // Floating containers follow the same collect-then-raise sequence as
                        // inline ones, using the floating markers and events.
                        collectContent = true;
                        inlineUiContainerType = child.NodeValue.Substring(HtmlFormatProvider.FLOATING_UI_CONTAINER_START_MARKER.Length);
                    }
                    else if (child.NodeValue == HtmlFormatProvider.FLOATING_UI_CONTAINER_END_MARKER)
                    {
                        string nodeHtml = htmlContent.ToString();
                        var paragraph = this.GetParagraphForContent(child);

                        FloatingUIContainerImportingEventArgs e = new FloatingUIContainerImportingEventArgs(inlineUiContainerType, nodeHtml, paragraph);
                        this.importSettings.OnFloatingUIContainerImporting(e);
                        if (!e.Handled)
                        {
                            try
                            {
                                var container = new FloatingUIContainer();
                                paragraph.Inlines.Add(container);
                                this.importSettings.OnFloatingUIContainerImported(new FloatingUIContainerImportedEventArgs(inlineUiContainerType, nodeHtml, container));
                            }
                            catch
                            {
                            }
                        }

                        collectContent = false;
                        inlineUiContainerType = null;
                        htmlContent.Clear();
                    }
                    continue;
                }

                if (collectContent)
                {
                    // While collecting, children are written as HTML text and never go through
                    // ProcessNode, so no styles are pushed for them.
                    child.ToString(htmlContent);
                }
                else
                {
                    this.ProcessNode(child);
                }
            }

            // After a paragraph element, the next content opens a new paragraph, and no line break
            // is pending.
            this.CurrentState.IsAfterParagraph = true;
            this.CurrentState.IsAfterBlock = false;
        }

        /// <summary>
        /// Returns the open paragraph when the current block is one and no paragraph has just
        /// closed. Otherwise OpenParagraph appends one and clears IsAfterParagraph, so the
        /// recursive call then returns it.
        /// </summary>
        private Paragraph GetParagraphForContent(INode currentNode)
        {
            if (CurrentBlock is Paragraph && !this.CurrentState.IsAfterParagraph)
            {                
                return (Paragraph)CurrentBlock;
            }

            this.OpenParagraph(currentNode);
            return this.GetParagraphForContent(currentNode);          
        }

        private void ProcessContentNode(INode node)
        {
            HtmlDocumentImporterState state = this.CurrentState;

            // The paragraph is obtained, and possibly opened, before the node kind is checked, so
            // even a br or an empty element can open a paragraph.
            Paragraph paragraph = this.GetParagraphForContent(node);

            // A br adds a line break, and so does any content that directly follows a block
            // element. A br right after a block gets only one break, because both conditions share
            // this branch.
            if (NodeIsLineBreak(node) || state.IsAfterBlock)
            {
                paragraph.Inlines.Add(new Break(BreakType.LineBreak));
                state.IsAfterBlock = false;
            }

            if (NodeIsImage(node))
            {
                ImageInline img = this.CreateImageInlineFromNode(node);
                paragraph.Inlines.Add(img);
            }
            else if (NodeCanContainText(node.ParentNode) && !string.IsNullOrEmpty(node.NodeValue))
            {
                // Text goes in only when it is non-empty and its parent can hold text.
                // Whitespace-only text still becomes a span.
                Span span = this.CreateSpanFromTextNode(node, paragraph);
                paragraph.Inlines.Add(span);
            }
        }

        /// <summary>
        /// The table is added to the container before rows are processed, so it sits in document
        /// order even if its contents are empty. Rows come from the table's children, including
        /// wrappers such as tbody. A table with no rows gets one row with one empty cell, then row
        /// spans are trimmed by ValidateTable.
        /// </summary>
        private void ProcessTableNode(INode node)
        {
            Table table = new Table();
            this.AddBlock(table);

            this.ApplyTableStyling(table, node);

            foreach (INode row in node.Children())
            {
                ProcessTableRow(table, row);
            }

            if(table.Rows.Count == 0)
            {
                var row = new TableRow();
                table.Rows.Add(row);
                var cell = new TableCell();
                row.Cells.Add(cell);
                cell.Blocks.Add(new Paragraph());
            }
            this.ValidateTable(table);
        }

        /// <summary>
        /// Rows and cells bypass ProcessNode, so the same three evaluator pushes and the final Pop
        /// are repeated here to keep row styles in scope for the cells. Non-tr children such as
        /// tbody or thead are descended into recursively, and text children contribute nothing.
        /// </summary>
        private void ProcessTableRow(Table table, INode node)
        {
            styleEvaluator.PushNewNodeBegin(node);
            PushPredefinedStyleNode(node);
            styleEvaluator.PushNodeStyle(node);

            if (NodeIsTableRow(node))
            {
                TableRow row = new TableRow();
                table.Rows.Add(row);

                this.ApplyTableRowStyling(row, node);

                foreach (INode cells in node.Children())
                {
                    this.ProcessTableCell(row, cells);
                }

                // A row with no cells gets one cell holding an empty paragraph.
                if (row.Cells.Count == 0)
                {
                    var cell = new TableCell();
                    row.Cells.Add(cell);
                    cell.Blocks.Add(new Paragraph());
                }
            }
            else
            {
                foreach (INode tableRow in node.Children())
                {
                    this.ProcessTableRow(table, tableRow);
                }
            }

            styleEvaluator.Pop();
        }

        /// <summary>
        /// Creates a cell for th or td. Other children of the row are descended into, so a stray
        /// text node under tr produces nothing. The cell's contents go through ProcessNode with the
        /// cell as the container.
        /// </summary>
        private void ProcessTableCell(TableRow row, INode node)
        {
            styleEvaluator.PushNewNodeBegin(node);
            PushPredefinedStyleNode(node);
            styleEvaluator.PushNodeStyle(node);

            if (NodeIsTableCell(node))
            {
                TableCell cell = new TableCell();
                row.Cells.Add(cell);

                string colspan = node.GetAttributeValue("colspan");
                string rowspan = node.GetAttributeValue("rowspan");

                int value;
                // Missing or non-numeric rowspan and colspan attributes leave the defaults, since
                // TryParse fails on null.
                if (int.TryParse(rowspan, out value))
                {
                    cell.RowSpan = value;
                }
                if (int.TryParse(colspan, out value))
                {
                    cell.ColumnSpan = value;
                }

                this.ApplyTableCellStyling(cell, node);
                // A fresh child state with the cell as its container starts with both flags false,
                // so the cell's first content opens a new paragraph in the cell.
                PushState();
                this.CurrentState.Container = cell;
                foreach (INode childNode in node.Children())
                {
                    this.ProcessNode(childNode);
                }
                PopState();
            }
            else
            {
                foreach (INode tableRow in node.Children())
                {
                    this.ProcessTableCell(row, tableRow);
                }
            }
            styleEvaluator.Pop();
        }

        /// <summary>
        /// Reads one side's border from border-{side}-width, -style and -color, each falling back
        /// to the given default. A recognised style also passes the thickness through
        /// HtmlHelper.ThicknesstoTo3DBorder.
        /// </summary>
        private Border ReadBorder(INode node, string side, double defaultBorderWidth, BorderStyle defaultStyle, Color defaultColor )
        {
            PropertyEvaluationResult result;
            double thickness = defaultBorderWidth;

            if ( styleEvaluator.EvaluatePropertyValue( node, "border-" + side + "-width", false, out result, null ) )
            {
                thickness = result.ValueAsDouble;
            }

            BorderStyle style = defaultStyle;
            
            if ( styleEvaluator.EvaluatePropertyValue( node, "border-" + side + "-style", false, out result, null ) )
            {
                BorderStyle? borderStyle = ConvertToBorderStyle(result.Value);
                if ( borderStyle != null )
                {
                    style = borderStyle.Value;
                    thickness  = HtmlHelper.ThicknesstoTo3DBorder ( style, thickness );
                }
            }
            else if (thickness > defaultBorderWidth)
            {
                // A width greater than the default with no style declared still gives a visible
                // Single border.
                style = BorderStyle.Single;
            }

            Color color = defaultColor;

            if ( styleEvaluator.EvaluatePropertyValue( node, "border-" + side + "-color", false, out result, null ) )
            {
                // Colour values may arrive as either colour type. The System.Drawing one is
                // converted, and any other value keeps the default colour.
                if ( result.Value is Color )
                {
                    color = (Color)result.Value;
                }
                else if ( result.Value is System.Drawing.Color )
                {
                    color = HtmlHelper.ToSystemWindowsMediaColor ( (System.Drawing.Color)result.Value );
                }
            }

            return new Border ( (float)thickness, style, color );
        }

        private TableBorders ReadTableBorders( INode node )
        {
            // The inside borders are read from border-insidehorizontal-* and
            // border-insidevertical-* properties.
            return new TableBorders( this.ReadBorder( node, "left", TableBorders.DefaultBorder.Thickness, TableBorders.DefaultBorder.Style, TableBorders.DefaultBorder.Color ),
                                     this.ReadBorder ( node, "top",  TableBorders.DefaultBorder.Thickness, TableBorders.DefaultBorder.Style,  TableBorders.DefaultBorder.Color ),
                                     this.ReadBorder ( node, "right",  TableBorders.DefaultBorder.Thickness, TableBorders.DefaultBorder.Style, TableBorders.DefaultBorder.Color ),
                                     this.ReadBorder ( node, "bottom",  TableBorders.DefaultBorder.Thickness, TableBorders.DefaultBorder.Style, TableBorders.DefaultBorder.Color ),
                                     this.ReadBorder ( node, "insidehorizontal",  TableBorders.DefaultBorder.Thickness, TableBorders.DefaultBorder.Style,  TableBorders.DefaultBorder.Color ),
                                     this.ReadBorder ( node, "insidevertical",  TableBorders.DefaultBorder.Thickness, TableBorders.DefaultBorder.Style,  TableBorders.DefaultBorder.Color ) );

        }

        private TableCellBorders ReadTableCellBorders( INode node )
        {
            return new TableCellBorders( this.ReadBorder( node, "left", TableCellBorders.DefaultBorder.Thickness, TableCellBorders.DefaultBorder.Style, TableCellBorders.DefaultBorder.Color ),
                                     this.ReadBorder ( node, "top",  TableCellBorders.DefaultBorder.Thickness, TableCellBorders.DefaultBorder.Style,  TableCellBorders.DefaultBorder.Color ),
                                     this.ReadBorder ( node, "right",  TableCellBorders.DefaultBorder.Thickness, TableCellBorders.DefaultBorder.Style, TableCellBorders.DefaultBorder.Color ),
                                     this.ReadBorder ( node, "bottom",  TableCellBorders.DefaultBorder.Thickness, TableCellBorders.DefaultBorder.Style, TableCellBorders.DefaultBorder.Color ) );

        }

        /// <summary>
        /// Padding starts at 0 on every side, and each declared side is truncated to an integer by
        /// ValueAsInt.
        /// </summary>
        private Padding ReadTableCellPadding( INode node )
        {
            Padding padding = new Padding(0);
            PropertyEvaluationResult result;
            if ( styleEvaluator.EvaluatePropertyValue( node, "padding-left", false, out result, null ) )
            {
                padding.Left = result.ValueAsInt;
            }

            if ( styleEvaluator.EvaluatePropertyValue( node, "padding-top", false, out result, null ) )
            {
                padding.Top = result.ValueAsInt;
            }

            if ( styleEvaluator.EvaluatePropertyValue( node, "padding-right", false, out result, null ) )
            {
                padding.Right = result.ValueAsInt;
            }

            if ( styleEvaluator.EvaluatePropertyValue( node, "padding-bottom", false, out result, null ) )
            {
                padding.Bottom = result.ValueAsInt;
            }

            return padding;
        }

        /// <summary>
        /// Reduces each cell's RowSpan so it does not reach past the table's rows. With rowsCount
        /// 3, ChildIndex 1 and RowSpan 5, the loop lowers RowSpan to 2, where 1 + 2 no longer
        /// exceeds 3. RowSpan is never lowered below 1.
        /// </summary>
        private void ValidateTable(Table table)
        {
            int rowsCount = table.Rows.Count;
            LinkedList<TableCell> cellsWithRowSpan = new LinkedList<TableCell>();

            foreach (TableRow row in table.Rows)
            {
                foreach (TableCell cell in row.Cells)
                {
                    if (cell.RowSpan > 0)
                    {
                        // AddFirst reverses the order, so cells are adjusted from the last row
                        // back to the first.
                        cellsWithRowSpan.AddFirst(cell);
                    }
                }
            }
            foreach (TableCell cell in cellsWithRowSpan)
            {
                int index = cell.Parent.ChildIndex + cell.RowSpan;
                while (index > rowsCount && cell.RowSpan > 1)
                {
                    cell.RowSpan = cell.RowSpan - 1;
                    index = cell.Parent.ChildIndex + cell.RowSpan;
                }
            }
        }

        internal void ApplyTableStyling(Table table, INode node)
        {
            // Table direction comes only from the dir attribute. CSS direction is not read for
            // tables.
            if(!string.IsNullOrEmpty(node.GetAttributeValue("dir")) && node.GetAttributeValue("dir").ToLower() == "rtl") 
            {
                table.FlowDirection = FlowDirection.RightToLeft;
            }

            PropertyEvaluationResult result;

            if (this.styleEvaluator.EvaluateNumericPropertyValue(node, "width", -100, false, out result, null))
            {
                double value = result.ValueAsDouble;
                // A negative width result is read as a percentage, so -50 becomes 50 percent. A
                // non-negative result is a fixed width.
                if (value < 0)
                {
                    table.PreferredWidth = new TableWidthUnit(TableWidthUnitType.Percent, (float)(-value));
                }
                else
                {
                    table.PreferredWidth = new TableWidthUnit(TableWidthUnitType.Fixed, (float)value);
                }
            }

            if (this.styleEvaluator.EvaluatePropertyValue(node, "background-color", true, out result, null))
            {
                table.Background = result.ValueAsColor;
            }

            // border-spacing becomes the table's cell spacing.
            if (this.styleEvaluator.EvaluatePropertyValue(node, "border-spacing", true, out result, null))
            {
                table.CellSpacing = result.ValueAsDouble;
            }

            if (this.styleEvaluator.EvaluatePropertyValue(node, "table-layout", false, out result, null))
            {
                string value = result.Value.ToString();
                if (value == "auto")
                {
                    table.LayoutMode = TableLayoutMode.AutoFit;
                }
                else if (value == "fixed")
                {
                    table.LayoutMode = TableLayoutMode.Fixed;
                }
            }

            // margin-left becomes the table indent.
            if (this.styleEvaluator.EvaluatePropertyValue(node, "margin-left", true, out result, null))
            {
                table.TableIndent = result.ValueAsDouble;
            }

            table.Borders = this.ReadTableBorders(node);    
        }

        internal void ApplyTableRowStyling(TableRow row, INode node)
        {
            PropertyEvaluationResult result;

            if (this.styleEvaluator.EvaluatePropertyValue(node, "height", false, out result, null))
            {
                double value = result.ValueAsDouble;
                // Only a positive height is applied. A zero or negative value leaves the row's
                // height unchanged.
                if (value > 0)
                {
                    row.Height = result.ValueAsDouble;
                }
            }
        }

        /// <summary>
        /// Applies background, preferred width, vertical alignment, borders and padding to a cell.
        /// The width handling matches ApplyTableStyling.
        /// </summary>
        internal void ApplyTableCellStyling(TableCell cell, INode node)
        {
            PropertyEvaluationResult result;
            if (this.styleEvaluator.EvaluatePropertyValue(node, "background-color", true, out result, null))
            {
                cell.Background = result.ValueAsColor;
            }

            if (this.styleEvaluator.EvaluateNumericPropertyValue(node, "width", -100, false, out result, null))
            {
                double value = result.ValueAsDouble;
                if (value < 0)
                {
                    cell.PreferredWidth = new TableWidthUnit(TableWidthUnitType.Percent, (float)(-value));
                }
                else
                {
                    cell.PreferredWidth = new TableWidthUnit(TableWidthUnitType.Fixed, (float)value);
                }
            }

            string vertAlign = node.GetAttributeValue("valign");

            RadVerticalAlignment? verticalAlignment = HtmlHelper.StringToVerticalAlignment(vertAlign);
            if (verticalAlignment != null)
            {
                cell.VerticalAlignment = verticalAlignment.Value;
            }

            // CSS vertical-align is applied after the valign attribute, so when both resolve the
            // CSS value wins.
            if (this.styleEvaluator.EvaluatePropertyValue(node, "vertical-align", true, out result, null))
            {
                verticalAlignment = HtmlHelper.StringToVerticalAlignment(result.Value as string);
                if (verticalAlignment != null)
                {
                    cell.VerticalAlignment = verticalAlignment.Value;
                }
            }

            cell.Borders = this.ReadTableCellBorders ( node );
            cell.Padding = this.ReadTableCellPadding ( node );
        }

        /// <summary>
        /// Pushes the formatting a tag implies on its own: link colour and underline, bold, italic,
        /// underline, heading sizes, font tag attributes, sub, sup, strike and bold table headers.
        /// Returns false when the tag implies nothing and no bag was pushed.
        /// </summary>
        internal bool PushPredefinedStyleNode(INode spanNode)
        {
            if (string.CompareOrdinal(spanNode.NodeName, "a") == 0)
            {
                // Only a elements with href get link formatting. Bookmark anchors stay plain.
                if (spanNode.GetAttributeValue("href") != null)
                {
                    ElementStyleBag underlineStyle = new ElementStyleBag(spanNode);
                    StyleClassPropertyDeclaration textDecorationProperty = new StyleClassPropertyDeclaration("text-decoration", UnderlineTypes.Line);
                    underlineStyle.AddPropertyDeclaration(textDecorationProperty);

                    StyleClassPropertyDeclaration colorProperty = new StyleClassPropertyDeclaration("color", System.Drawing.Color.Blue);
                    underlineStyle.AddPropertyDeclaration(colorProperty);

                    this.styleEvaluator.PushStyleNodeValue(underlineStyle);
                }
            }
            else if (string.CompareOrdinal(spanNode.NodeName, "b") == 0 || string.CompareOrdinal(spanNode.NodeName, "strong") == 0)
            {
                ElementStyleBag boldStyle = new ElementStyleBag(spanNode);
                StyleClassPropertyDeclaration fontWeightDecl = new StyleClassPropertyDeclaration("font-weight", FontWeights.Bold);
                boldStyle.AddPropertyDeclaration(fontWeightDecl);
                this.styleEvaluator.PushStyleNodeValue(boldStyle);
            }
            else if (string.CompareOrdinal(spanNode.NodeName, "i") == 0 || string.CompareOrdinal(spanNode.NodeName, "em") == 0)
            {
                ElementStyleBag italicStyle = new ElementStyleBag(spanNode);
                StyleClassPropertyDeclaration fontStyleDecl = new StyleClassPropertyDeclaration("font-style", FontStyles.Italic);
                italicStyle.AddPropertyDeclaration(fontStyleDecl);
                this.styleEvaluator.PushStyleNodeValue(italicStyle);
            }
            else if (string.CompareOrdinal(spanNode.NodeName, "u") == 0)
            {
                var underlineStyle = new ElementStyleBag(spanNode);
                // This pushes the non-string UnderlineTypes.Line value, which FillSpanProperties
                // assigns directly.
                StyleClassPropertyDeclaration textDecorationProperty = new StyleClassPropertyDeclaration("text-decoration-underline", UnderlineTypes.Line);
                underlineStyle.AddPropertyDeclaration(textDecorationProperty);
                this.styleEvaluator.PushStyleNodeValue(underlineStyle);
            }
            else if (!this.importSettings.UseHtmlHeadingStyles && string.CompareOrdinal(spanNode.NodeName, "h1") == 0)
            {
                // Heading sizes are pushed here only when HTML heading styles are off. With them
                // on, the heading style supplies the font.
                this.PushHeaderFontStyle(spanNode, 32);
            }
            else if (!this.importSettings.UseHtmlHeadingStyles && string.CompareOrdinal(spanNode.NodeName, "h2") == 0)
            {
                this.PushHeaderFontStyle(spanNode, 24);
            }
            else if (!this.importSettings.UseHtmlHeadingStyles && string.CompareOrdinal(spanNode.NodeName, "h3") == 0)
            {
                this.PushHeaderFontStyle(spanNode, 19);
            }
            else if (!this.importSettings.UseHtmlHeadingStyles && string.CompareOrdinal(spanNode.NodeName, "h4") == 0)
            {
                this.PushHeaderFontStyle(spanNode, 16);
            }
            else if (!this.importSettings.UseHtmlHeadingStyles && string.CompareOrdinal(spanNode.NodeName, "h5") == 0)
            {
                this.PushHeaderFontStyle(spanNode, 13);
            }
            else if (!this.importSettings.UseHtmlHeadingStyles && string.CompareOrdinal(spanNode.NodeName, "h6") == 0)
            {
                this.PushHeaderFontStyle(spanNode, 11);
            }
            else if (string.CompareOrdinal(spanNode.NodeName, "font") == 0)
            {
                ElementStyleBag fontStyle = new ElementStyleBag(spanNode);
                if (spanNode.GetAttributeValue("size") != null)
                {
                    //http://www.w3.org/TR/css3-fonts/#font-size-prop
                    string attrValue = spanNode.GetAttributeValue("size");

                    // Relative sizes move from FontTagDefaultSize: "+1" gives "medium", and "-1"
                    // gives "x-small".
                    if (attrValue.StartsWith("+"))
                    {
                        int incremnet;
                        if (int.TryParse(attrValue.Substring(1), out incremnet))
                        {
                            fontStyle.AddPropertyDeclaration(new StyleClassPropertyDeclaration("font-size", GetCssRelativeFontSize(HtmlDocumentImporter.FontTagDefaultSize + incremnet)));
                        }
                    }
                    else if (attrValue.StartsWith("-"))
                    {
                        int decrement;
                        if (int.TryParse(attrValue.Substring(1), out decrement))
                        {
                            fontStyle.AddPropertyDeclaration(new StyleClassPropertyDeclaration("font-size", this.GetCssRelativeFontSize(HtmlDocumentImporter.FontTagDefaultSize - decrement)));
                        }
                    }
                    else
                    {
                        int size;
                        if (int.TryParse(attrValue, out size))
                        {
                            // Absolute sizes 1 to 7 map to index 0 to 6 after clamping. size="5"
                            // gives "large", which FillSpanProperties turns into 24.
                            size -= 1;
                            size = Math.Max(0, Math.Min(HtmlDocumentImporter.CssRelativeFontSizes.Length - 1, size));
                            fontStyle.AddPropertyDeclaration(new StyleClassPropertyDeclaration("font-size", this.GetCssRelativeFontSize(size)));
                        }
                    }
                }

                if (spanNode.GetAttributeValue("face") != null)
                {
                    // The face attribute is passed as is, and GetFontFamily later resolves any
                    // comma-separated list.
                    fontStyle.AddPropertyDeclaration(new StyleClassPropertyDeclaration("font-family", spanNode.GetAttributeValue("face")));
                }

                if (spanNode.GetAttributeValue("color") != null)
                {
                    var colorResult = new PropertyValue();
                    colorResult.Value = spanNode.GetAttributeValue("color");
                    // Values starting with "#" are marked as hex before conversion. Other values
                    // keep the PropertyValue's default type, so named colours are converted under
                    // that type.
                    if (colorResult.Value.StartsWith("#"))
                    {
                        colorResult.Type = PropertyValueType.Hex;
                    }
                    fontStyle.AddPropertyDeclaration(new StyleClassPropertyDeclaration("color", colorResult.ToColor()));
                }

                this.styleEvaluator.PushStyleNodeValue(fontStyle);
            }
            else if (string.CompareOrdinal(spanNode.NodeName, "sub") == 0)
            {
                ElementStyleBag subscriptStyle = new ElementStyleBag(spanNode);
                StyleClassPropertyDeclaration subscriptPropertyDeclaration = new StyleClassPropertyDeclaration("vertical-align", BaselineAlignment.Subscript);
                subscriptStyle.AddPropertyDeclaration(subscriptPropertyDeclaration);
                this.styleEvaluator.PushStyleNodeValue(subscriptStyle);
            }
            else if (string.CompareOrdinal(spanNode.NodeName, "sup") == 0)
            {
                ElementStyleBag supscriptStyle = new ElementStyleBag(spanNode);
                StyleClassPropertyDeclaration supscriptPropertyDeclaration = new StyleClassPropertyDeclaration("vertical-align", BaselineAlignment.Superscript);
                supscriptStyle.AddPropertyDeclaration(supscriptPropertyDeclaration);
                this.styleEvaluator.PushStyleNodeValue(supscriptStyle);
            }
            else if (string.CompareOrdinal(spanNode.NodeName, "s") == 0 || string.CompareOrdinal(spanNode.NodeName, "strike") == 0)
            {
                ElementStyleBag strikeStyle = new ElementStyleBag(spanNode);
                // The string "line-through" is what FillSpanProperties checks for to turn
                // strikethrough on.
                StyleClassPropertyDeclaration supscriptPropertyDeclaration = new StyleClassPropertyDeclaration("text-decoration-strikethrough", "line-through");
                strikeStyle.AddPropertyDeclaration(supscriptPropertyDeclaration);
                this.styleEvaluator.PushStyleNodeValue(strikeStyle);
            }
            else if (string.CompareOrdinal(spanNode.NodeName, "th") == 0)
            {
                // th content is bold by default. ProcessTableCell calls this method for each cell
                // node.
                ElementStyleBag boldStyle = new ElementStyleBag(spanNode);
                StyleClassPropertyDeclaration fontWeightDecl = new StyleClassPropertyDeclaration("font-weight", FontWeights.Bold);
                boldStyle.AddPropertyDeclaration(fontWeightDecl);
                this.styleEvaluator.PushStyleNodeValue(boldStyle);
            }
            else
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Turns registered CSS rules into document styles. Single element selectors for p, table,
        /// span and body feed one default style. Each single-part class selector feeds a style set
        /// keyed by its class, with the declarations of all selectors for that class merged in rule
        /// set order. The selectors are registered with the evaluator so matching nodes later
        /// report these styles.
        /// </summary>
        private void ExtractStyleDefinitionsFromCss()
        {
            var classesToDeclarations = new Dictionary<string, List<SlectorDecalrations>>();
            var defaultClassSelectors = new List<SlectorDecalrations>();

            foreach (RuleSet ruleSet in this.styleEvaluator.RuleSets)
            {
                foreach (Selector selector in ruleSet.Selectors)
                {
                    // The default-selector test runs first, so a selector is placed in at most one
                    // of the two groups.
                    if ( this.IsDefaultStyleSelecotr(selector ) )
                    {
                        defaultClassSelectors.Add(new SlectorDecalrations(selector, ruleSet.Declarations));
                    }
                    else if ( this.ShouldCreateStyleForSelector ( selector ) )
                    {
                        string className = selector.SelectorParts[0].Class;
                        if ( !classesToDeclarations.ContainsKey ( className ) )
                        {
                            classesToDeclarations[className] = new List<SlectorDecalrations>();
                        }

                        classesToDeclarations[className].Add(new SlectorDecalrations(selector, ruleSet.Declarations));
                    }
                }
            }

            // All style additions are bracketed by BeginStylesUpdate and EndStylesUpdate.
            this.document.BeginStylesUpdate();

            StyleDefinition defaultStyle;
            if (this.FillDefaultStyle(defaultClassSelectors, out defaultStyle))
            {
                StyleSet defaultStyleSet = new StyleSet();
                defaultStyleSet.DefaultStyle = defaultStyle;

                foreach (var selector in defaultClassSelectors.Select(t => t.Selector))
                {
                    this.styleEvaluator.RegisterStyleDefinition(defaultStyle.Name, selector, defaultStyleSet);
                }
                // Added under the default document style name, replacing nothing in the evaluator
                // lookup except through the registered selectors.
                document.StyleRepository.Add(defaultStyle);
            }

            foreach (var kvp in classesToDeclarations)
            {
                var selectors = kvp.Value;
                // Declarations from every selector for this class are concatenated, so a later
                // rule's values follow an earlier one's in the collection.
                var declarations = selectors.SelectMany(i => i.Decalrations).ToArray();

                StyleSet styleSet;
                if (this.FillStyleFromDeclarations(kvp.Key, declarations, out styleSet))
                {
                    foreach (var selector in selectors.Select(t => t.Selector))
                    {
                        this.styleEvaluator.RegisterStyleDefinition(kvp.Key, selector, styleSet);
                    }

                    foreach (StyleDefinition sd in styleSet.Styles)
                    {
                        document.StyleRepository.Add(sd);
                    }
                }
            }

            this.document.EndStylesUpdate();
        }

        /// <summary>
        /// Builds the default style when any default selector exists. Span properties come from
        /// span rules and fall back to body rules, and paragraph properties come from p rules and
        /// fall back to body rules. A stylesheet with only table rules still produces a default
        /// style, filled from empty declarations.
        /// </summary>
        private bool FillDefaultStyle(List<SlectorDecalrations> defaultClassSelectors, out StyleDefinition defaultStyle)
        {
            if (defaultClassSelectors.Count == 0)
            {
                defaultStyle = null;
                return false;
            }

            var bodyDeclarations = this.GetDecalrationsForElement(defaultClassSelectors, "body");
            var spanDeclarations = this.GetDecalrationsForElement(defaultClassSelectors, "span");
            var paragaphDeclarations = this.GetDecalrationsForElement(defaultClassSelectors, "p");

            EvaluateProperty evalSpanStyle = delegate(string propName, bool isPropertyInheriting, out PropertyEvaluationResult result, IEnumerable<string> disregarderdDefaultStyleBagProperties)
                                         {
                                             if (this.styleEvaluator.EvaluatePropertyValue(spanDeclarations, propName, out result))
                                             {
                                                 return true;
                                             }
                                             return this.styleEvaluator.EvaluatePropertyValue(bodyDeclarations, propName, out result);
                                         };

            EvaluateProperty evalParagaphStyle = delegate(string propName, bool isPropertyInheriting, out PropertyEvaluationResult result, IEnumerable<string> disregarderdDefaultStyleBagProperties)
                                         {
                                             if (this.styleEvaluator.EvaluatePropertyValue(paragaphDeclarations, propName, out result))
                                             {
                                                 return true;
                                             }
                                             return this.styleEvaluator.EvaluatePropertyValue(bodyDeclarations, propName, out result);
                                         };

            defaultStyle = new StyleDefinition(RadDocumentDefaultStyles.DefaultDocumentStyleName, StyleType.Default);
            defaultStyle.IsCustom = false;
            this.FillSpanProperties(defaultStyle.SpanProperties, evalSpanStyle);
            this.FillParagraphProperties(defaultStyle.ParagraphProperties, evalParagaphStyle);

            return true;
        }

        private CssDeclarationCollection GetDecalrationsForElement(List<SlectorDecalrations> defaultClassSelectors, string tag)
        {
            // Only single-part selectors whose element name equals tag contribute.
            var selectors = defaultClassSelectors.Where(s => s.Selector.SelectorParts.Count == 1 && s.Selector.SelectorParts[0].ElementName == tag);
            var declarations = selectors.SelectMany(s => s.Decalrations).ToList();

            CssDeclarationCollection bodyDeclarations = new CssDeclarationCollection(declarations);
            return bodyDeclarations;
        }

        private bool ShouldCreateStyleForSelector(Selector selector)
        {
            // Only single-part selectors with a non-empty class get their own styles. Descendant
            // or compound chains are left to the evaluator alone.
            if (selector.SelectorParts.Count == 1)
            {
                return !string.IsNullOrEmpty(selector.SelectorParts[0].Class);
            }
            return false;
        }

        private bool IsDefaultStyleSelecotr(Selector selector)
        {
            // Requires one part with no child part and an element name of p, table, span or body.
            if (selector.SelectorParts.Count == 1 && selector.SelectorParts[0].Child == null)
            {
                return (selector.SelectorParts[0].ElementName == "p") || (selector.SelectorParts[0].ElementName == "table")
                    || (selector.SelectorParts[0].ElementName == "span") || (selector.SelectorParts[0].ElementName == "body");
            }

            return false;
        }

        /// <summary>
        /// Builds the styles for one class. If the declarations carry the metadata style-type
        /// property, one style of that type is rebuilt: a local type or an unparsable type gives
        /// false and no style, and only Character and Paragraph are accepted. Without metadata, a
        /// character style and a paragraph style are created from the class name plus an import
        /// suffix, both filled from the same declarations.
        /// </summary>
        private bool FillStyleFromDeclarations(string className, IEnumerable<Declaration> declarations, out StyleSet styleSet)
        {
            styleSet = new StyleSet();

            CssDeclarationCollection cssDecalrations = new CssDeclarationCollection(declarations);
            EvaluateProperty eval = delegate(string propName, bool isPropertyInheriting, out PropertyEvaluationResult result, IEnumerable<string> disregarderdDefaultProperties)
                                        {
                                            return this.styleEvaluator.EvaluatePropertyValue(cssDecalrations, propName, out result);
                                        };

            StyleClassPropertyDeclarationBase decl;
            if (cssDecalrations.Properties.TryGetValue(HtmlFormatProvider.METADATA_CSS_STYLE_TYPE, out decl))
            {
                StyleDefinition sd = new StyleDefinition();
                string styleTypeString = this.GetStringValueFromDeclaration(decl);
                if (styleTypeString == HtmlFormatProvider.METADATA_CSS_STYLE_TYPE_LOCAL)
                {
                    return false;
                }

                StyleType styleType = StyleType.Unknown;
                if (TelerikUtils.EnumTryParse<StyleType>(styleTypeString, true, out styleType))
                {
                    sd.Type = styleType;
                }
                else
                {
                    return false;
                }


                // The metadata style name overrides the class name when present.
                if (cssDecalrations.Properties.TryGetValue(HtmlFormatProvider.METADATA_CSS_STYLE_NAME, out decl))
                {
                    sd.Name = this.GetStringValueFromDeclaration(decl);
                }
                else
                {
                    sd.Name = className;
                }

                // Name clash handling must run before the style is added to the repository by
                // ExtractStyleDefinitionsFromCss.
                this.FixStyleIfDefaultOrCustom(sd);

                if (sd.Type == StyleType.Character)
                {
                    this.FillSpanProperties(sd.SpanProperties, eval);
                    styleSet.SpanStyle = sd;
                }
                else if (sd.Type == StyleType.Paragraph)
                {
                    // Paragraph styles get both span and paragraph properties. Character styles
                    // get only span properties.
                    this.FillSpanProperties(sd.SpanProperties, eval);
                    this.FillParagraphProperties(sd.ParagraphProperties, eval);
                    styleSet.ParagraphStyle = sd;
                }
                else
                {
                    return false;
                }

                // BasedOn and linked style names are stored only as names here.
                if (cssDecalrations.Properties.TryGetValue(HtmlFormatProvider.METADATA_CSS_STYLE_BASEDON_NAME, out decl))
                {
                    sd.BasedOnName = this.GetStringValueFromDeclaration(decl);
                }
                if (cssDecalrations.Properties.TryGetValue(HtmlFormatProvider.METADATA_CSS_STYLE_LINKED_NAME, out decl))
                {
                    sd.LinkedStyleName = this.GetStringValueFromDeclaration(decl);
                }
            }
            else
            {
                StyleDefinition spanStyle = new StyleDefinition(className + HtmlFormatProvider.SPAN_STYLE_IMPORT_SUFFIX, StyleType.Character);
                this.FixStyleIfDefaultOrCustom(spanStyle);
                this.FillSpanProperties(spanStyle.SpanProperties, eval);
                styleSet.SpanStyle = spanStyle;
			
                StyleDefinition paragraphStyle = new StyleDefinition(className + HtmlFormatProvider.PARAGRAPH_STYLE_IMPORT_SUFFIX, StyleType.Paragraph);
                this.FixStyleIfDefaultOrCustom(paragraphStyle);
                this.FillSpanProperties(paragraphStyle.SpanProperties, eval);
                this.FillParagraphProperties(paragraphStyle.ParagraphProperties, eval);
                styleSet.ParagraphStyle = paragraphStyle;
            }

            return true;
        }

        /// <summary>
        /// Reconciles a new style with an existing one of the same name. With the same type, it
        /// copies the IsCustom and IsDefault flags so the style keeps its built-in status. With a
        /// different type, it appends "_" and checks again, so "x" can become "x_" and then "x__"
        /// until the name is free or the types match.
        /// </summary>
        private void FixStyleIfDefaultOrCustom(StyleDefinition sd)
        {
            StyleDefinition existingStyle = document.StyleRepository.GetValueOrNull(sd.Name, true);
            if (existingStyle != null)
            {
                if (existingStyle.Type == sd.Type)
                {
                    sd.IsCustom = existingStyle.IsCustom;
                    sd.IsDefault = existingStyle.IsDefault;
                }
                else
                {
                    sd.Name = sd.Name + "_";
                    this.FixStyleIfDefaultOrCustom(sd);
                }
            }
        }

        /// <summary>
        /// The declaration's value is cast to string, so metadata declarations are expected to hold
        /// text values.
        /// </summary>
        private string GetStringValueFromDeclaration(StyleClassPropertyDeclarationBase declaration)
        {
            return (string)declaration.PropertyValue.Value;
        }
    }
}
