/*
 * Turns HTML text into a DomDocument tree. ParseDom builds the html, head and body elements first
 * and keeps a stack of open elements with body at the bottom. It then scans for '<': text between
 * tags goes to AddText, and markup goes to ReadMarkup. ReadMarkup handles comments, declarations
 * and processing instructions, end tags through CloseElement, and start tags through ReadName,
 * ReadAttributes and OpenElement. CloseImplied, CloseIfOpen and CloseElement pop the stack but
 * never below body. The text, read position, stack and message list are fields reset by each
 * ParseDom call, so one instance parses one document at a time.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Parsing
{
    /// <summary>
    /// The text encodings the HTML parser reads.
    /// </summary>
    public enum CharEncoding
    {
        UTF8,
        Unicode,
        ASCII,
        Latin1,
    }

    /// <summary>
    /// Settings read by ParseDom(Stream); the encoding defaults to UTF8.
    /// </summary>
    public class HtmlParserOptions
    {
        public HtmlParserOptions()
        {
            this.CharEncoding = CharEncoding.UTF8;
        }

        public CharEncoding CharEncoding { get; set; }
    }

    /// <summary>
    /// The remarks the parser makes on markup it had to repair (e.g. an end tag that closes nothing).
    /// </summary>
    public class HtmlParserMessageCollection : List<string>
    {
    }

    /// <summary>
    /// Reads HTML, as browsers accept it, into a document tree: missing html/head/body elements are added, empty
    /// elements (br, img ...) never hold children, an open paragraph ends where a block starts, list items, table
    /// rows and cells end where the next one starts, and entities in text and attribute values are decoded. The
    /// content of style, script, title and textarea is kept as one text.
    /// </summary>
    public class HtmlParser
    {
        /// <summary>
        /// These elements are never pushed on the open stack, so content after them becomes their
        /// sibling; DomNode.ToString writes them without an end tag.
        /// </summary>
        private static readonly HashSet<string> VoidElements = new HashSet<string>
        {
            "area", "base", "br", "col", "embed", "hr", "img", "input", "link", "meta", "param", "source", "track", "wbr", "basefont", "frame", "isindex"
        };

        /// <summary>
        /// True for an element that has no content and no end tag (br, img ...).
        /// </summary>
        internal static bool IsVoidElement(string name)
        {
            return VoidElements.Contains(name);
        }

        /// <summary>
        /// Elements whose content is read up to their end tag as one text, without looking for
        /// markup inside.
        /// </summary>
        private static readonly HashSet<string> RawTextElements = new HashSet<string> { "script", "style", "textarea", "title", "xmp" };

        /// <summary>
        /// Elements placed in head when they come before any body content; OpenElement leaves
        /// script out of this.
        /// </summary>
        private static readonly HashSet<string> HeadElements = new HashSet<string> { "title", "style", "meta", "link", "base", "script" };

        /// <summary>
        /// Starting any of these ends an open p, unless a div, td, th, li or table was opened
        /// inside that p. With body&gt;p&gt;b open, "&lt;div&gt;" pops b and p, and the div becomes
        /// a child of body.
        /// </summary>
        private static readonly HashSet<string> ClosesParagraph = new HashSet<string>
        {
            "p", "div", "h1", "h2", "h3", "h4", "h5", "h6", "ul", "ol", "dl", "table", "pre", "blockquote", "hr", "form",
            "address", "section", "article", "aside", "header", "footer", "nav", "figure", "fieldset", "center", "li", "dd", "dt"
        };

        private string text;
        /// <summary>
        /// Index of the next unread character; every reading method advances it past what it
        /// consumed.
        /// </summary>
        private int position;
        private DomDocument document;
        private DomNode body;
        private DomNode head;
        /// <summary>
        /// Stack of open elements, innermost last; index 0 is always body, and the pop loops stop
        /// above it.
        /// </summary>
        private List<DomNode> open;
        /// <summary>
        /// Remarks about repaired markup; this is the caller's collection when one was given.
        /// </summary>
        private HtmlParserMessageCollection messages;

        public HtmlParser()
        {
            this.Options = new HtmlParserOptions();
        }

        public HtmlParserOptions Options { get; private set; }

        public IDocument ParseDom(Stream input, HtmlParserMessageCollection messages)
        {
            // The third argument lets a byte order mark override the encoding from Options;
            // disposing the reader also closes the input stream.
            using (StreamReader reader = new StreamReader(input, this.GetEncoding(), true))
            {
                return this.ParseDom(reader.ReadToEnd(), messages);
            }
        }

        public IDocument ParseDom(string html, HtmlParserMessageCollection messages)
        {
            // Null input parses as empty and yields just the html, head and body skeleton.
            this.text = html ?? string.Empty;
            this.position = 0;
            // Without a caller's collection, remarks go to a private one that is then discarded.
            this.messages = messages ?? new HtmlParserMessageCollection();
            this.document = new DomDocument();
            DomNode htmlElement = new DomNode(NodeType.ELEMENT_NODE, "html", null);
            this.head = new DomNode(NodeType.ELEMENT_NODE, "head", null);
            this.body = new DomNode(NodeType.ELEMENT_NODE, "body", null);
            this.document.AppendChild(htmlElement);
            htmlElement.AppendChild(this.head);
            htmlElement.AppendChild(this.body);
            // Content outside any other element therefore lands in body, even text that comes
            // before a <body> tag.
            this.open = new List<DomNode> { this.body };

            while (this.position < this.text.Length)
            {
                int tag = this.text.IndexOf('<', this.position);
                if (tag < 0)
                {
                    this.AddText(this.text.Substring(this.position));
                    break;
                }

                if (tag > this.position)
                {
                    this.AddText(this.text.Substring(this.position, tag - this.position));
                }

                this.position = tag;
                // A '<' that starts no recognisable markup is kept as text. In "1 < 2" the name
                // after '<' is empty, so "<" is added and scanning resumes at the space.
                if (!this.ReadMarkup())
                {
                    this.AddText("<");
                    this.position++;
                }
            }

            return this.document;
        }

        private Encoding GetEncoding()
        {
            switch (this.Options.CharEncoding)
            {
                case CharEncoding.Unicode: return Encoding.Unicode;
                case CharEncoding.ASCII: return Encoding.ASCII;
                case CharEncoding.Latin1: return Encoding.GetEncoding(28591);
                default: return new UTF8Encoding(false);
            }
        }

        private DomNode Current
        {
            // The innermost open element, which receives every new node.
            get { return this.open[this.open.Count - 1]; }
        }

        private void AddText(string value)
        {
            if (value.Length == 0)
            {
                return;
            }

            // Entities are decoded here, e.g. "&amp;" becomes "&".
            string decoded = WebUtility.HtmlDecode(value);
            List<DomNode> siblings = this.Current.ChildList;
            DomNode last = siblings.Count > 0 ? siblings[siblings.Count - 1] : null;
            // Text is merged into a preceding text node, so "1 < 2", read as "1 ", "<" and " 2",
            // ends up as one text node.
            if (last != null && last.NodeType == NodeType.TEXT_NODE)
            {
                last.NodeValue += decoded;
            }
            else
            {
                this.Current.AppendChild(new DomNode(NodeType.TEXT_NODE, "#text", decoded));
            }
        }

        private bool ReadMarkup()
        {
            // Comments are checked before the general "<!" case; an unterminated comment takes the
            // rest of the input.
            if (this.StartsWith("<!--"))
            {
                int end = this.text.IndexOf("-->", this.position + 4, StringComparison.Ordinal);
                string comment = end < 0 ? this.text.Substring(this.position + 4) : this.text.Substring(this.position + 4, end - this.position - 4);
                this.Current.AppendChild(new DomNode(NodeType.COMMENT_NODE, "#comment", comment));
                this.position = end < 0 ? this.text.Length : end + 3;
                return true;
            }

            // A doctype or other "<!" declaration is skipped without adding a node. "<?...?>"
            // becomes a processing-instruction node with the trailing '?' removed, e.g. "<?abc?>"
            // gives "abc".
            if (this.StartsWith("<!") || this.StartsWith("<?"))
            {
                int end = this.text.IndexOf('>', this.position);
                string content = end < 0 ? this.text.Substring(this.position + 2) : this.text.Substring(this.position + 2, end - this.position - 2);
                if (this.text[this.position + 1] == '?')
                {
                    this.Current.AppendChild(new DomNode(NodeType.PROCESSING_INSTRUCTION_NODE, "#pi", content.TrimEnd('?')));
                }

                this.position = end < 0 ? this.text.Length : end + 1;
                return true;
            }

            if (this.StartsWith("</"))
            {
                // An end tag needs a valid name: "</ >" or "</3>" returns false, and the '<'
                // becomes text.
                int nameStart = this.position + 2;
                string name = this.ReadName(nameStart);
                if (name.Length == 0)
                {
                    return false;
                }

                // Anything between the name and '>' is skipped; an end tag with no '>' consumes
                // the rest of the input.
                int end = this.text.IndexOf('>', nameStart);
                this.position = end < 0 ? this.text.Length : end + 1;
                this.CloseElement(name);
                return true;
            }

            string tagName = this.ReadName(this.position + 1);
            if (tagName.Length == 0)
            {
                return false;
            }

            // Moves past '<' and the name so ReadAttributes starts right after the name.
            this.position += 1 + tagName.Length;
            DomNode element = new DomNode(NodeType.ELEMENT_NODE, tagName, null);
            bool selfClosing = this.ReadAttributes(element);
            this.OpenElement(element, selfClosing);
            return true;
        }

        private bool StartsWith(string value)
        {
            return string.CompareOrdinal(this.text, this.position, value, 0, value.Length) == 0;
        }

        private string ReadName(int start)
        {
            // Name characters are letters, digits, ':', '-' and '_'; the first must be a letter,
            // and the result is lower-case, e.g. "H1" gives "h1".
            int i = start;
            while (i < this.text.Length && (char.IsLetterOrDigit(this.text[i]) || this.text[i] == ':' || this.text[i] == '-' || this.text[i] == '_'))
            {
                i++;
            }

            // i == start is tested first, so text[start] is read only when at least one character
            // matched and start is in range.
            if (i == start || !char.IsLetter(this.text[start]))
            {
                return string.Empty;
            }

            return this.text.Substring(start, i - start).ToLowerInvariant();
        }

        /// <summary>
        /// Reads the attributes up to the end of the tag; true when the tag closes itself ("/>").
        /// </summary>
        private bool ReadAttributes(DomNode element)
        {
            // Runs until '>' or "/>" ends the tag; reaching the end of input returns false, so the
            // element is treated as open.
            while (this.position < this.text.Length)
            {
                char c = this.text[this.position];
                if (char.IsWhiteSpace(c))
                {
                    this.position++;
                    continue;
                }

                if (c == '>')
                {
                    this.position++;
                    return false;
                }

                if (c == '/' && this.position + 1 < this.text.Length && this.text[this.position + 1] == '>')
                {
                    this.position += 2;
                    return true;
                }

                int nameStart = this.position;
                // An attribute name runs to whitespace, '=', '>' or "/>".
                while (this.position < this.text.Length && !char.IsWhiteSpace(this.text[this.position]) && "=>".IndexOf(this.text[this.position]) < 0 &&
                       !(this.text[this.position] == '/' && this.position + 1 < this.text.Length && this.text[this.position + 1] == '>'))
                {
                    this.position++;
                }

                string name = this.text.Substring(nameStart, this.position - nameStart);
                if (name.Length == 0)
                {
                    // A stray character, such as a '=' with no name before it, is skipped one at a
                    // time.
                    this.position++;
                    continue;
                }

                while (this.position < this.text.Length && char.IsWhiteSpace(this.text[this.position]))
                {
                    this.position++;
                }

                string value = string.Empty;
                // Without '=', the attribute is present with an empty value, as in "checked".
                if (this.position < this.text.Length && this.text[this.position] == '=')
                {
                    this.position++;
                    while (this.position < this.text.Length && char.IsWhiteSpace(this.text[this.position]))
                    {
                        this.position++;
                    }

                    value = this.ReadAttributeValue();
                }

                // SetAttribute lower-cases the name and ignores duplicates; the value is
                // entity-decoded first.
                element.SetAttribute(name, WebUtility.HtmlDecode(value));
            }

            return false;
        }

        private string ReadAttributeValue()
        {
            if (this.position >= this.text.Length)
            {
                return string.Empty;
            }

            char quote = this.text[this.position];
            // A quoted value runs to the matching quote, so the other quote kind may appear inside
            // it; an unclosed quote takes the rest of the input.
            if (quote == '"' || quote == '\'')
            {
                int end = this.text.IndexOf(quote, this.position + 1);
                if (end < 0)
                {
                    end = this.text.Length;
                }

                string quoted = this.text.Substring(this.position + 1, end - this.position - 1);
                this.position = Math.Min(this.text.Length, end + 1);
                return quoted;
            }

            int start = this.position;
            // An unquoted value ends at whitespace or '>'.
            while (this.position < this.text.Length && !char.IsWhiteSpace(this.text[this.position]) && this.text[this.position] != '>')
            {
                this.position++;
            }

            return this.text.Substring(start, this.position - start);
        }

        private void OpenElement(DomNode element, bool selfClosing)
        {
            string name = element.NodeName;
            // These tags add no node: their attributes are copied onto the skeleton elements made
            // by ParseDom, and a name already there keeps its earlier value.
            if (name == "html" || name == "body" || name == "head")
            {
                // The html element is found as body's parent.
                DomNode existing = name == "html" ? (DomNode)this.body.ParentNode : (name == "body" ? this.body : this.head);
                for (int i = 0; i < element.Attributes.Length; i++)
                {
                    existing.SetAttribute(element.Attributes.Item(i).NodeName, element.Attributes.Item(i).NodeValue);
                }

                return;
            }

            // This applies only while body is the sole open element and has no children; later
            // title, style, meta, link or base elements go into body. ReadRawText does nothing for
            // meta, link and base.
            if (HeadElements.Contains(name) && this.open.Count == 1 && this.body.ChildList.Count == 0 && name != "script")
            {
                this.head.AppendChild(element);
                this.ReadRawText(element);
                return;
            }

            // Implied ends run before the append so the new element gets the right parent, e.g. a
            // second li becomes a sibling of the first.
            this.CloseImplied(name);
            if (this.Current.NodeName == "tr" && name != "td" && name != "th" && !RawTextElements.Contains(name))
            {
                // Content met in a row outside any cell goes into a cell of its own.
                DomNode cell = new DomNode(NodeType.ELEMENT_NODE, "td", null);
                this.Current.AppendChild(cell);
                this.open.Add(cell);
            }

            this.Current.AppendChild(element);
            // Void and self-closing elements are not pushed, so "<div/>" gives an empty div and
            // what follows is its sibling.
            if (VoidElements.Contains(name) || selfClosing)
            {
                return;
            }

            if (RawTextElements.Contains(name))
            {
                // Raw text elements consume their content and end tag now, so they are not pushed
                // either.
                this.ReadRawText(element);
                return;
            }

            this.open.Add(element);
        }

        private void ReadRawText(DomNode element)
        {
            if (!RawTextElements.Contains(element.NodeName))
            {
                return;
            }

            // Finds the end tag by a case-insensitive search for "</name", so "</STYLE" ends a
            // style element.
            int end = this.text.IndexOf("</" + element.NodeName, this.position, StringComparison.OrdinalIgnoreCase);
            string content = end < 0 ? this.text.Substring(this.position) : this.text.Substring(this.position, end - this.position);
            if (content.Length > 0)
            {
                // Style and script content is kept exactly as written, while title, textarea and
                // xmp content has its entities decoded.
                string value = element.NodeName == "style" || element.NodeName == "script" ? content : WebUtility.HtmlDecode(content);
                element.AppendChild(new DomNode(NodeType.TEXT_NODE, "#text", value));
            }

            // Without an end tag, the content runs to the end of input.
            if (end < 0)
            {
                this.position = this.text.Length;
            }
            else
            {
                int close = this.text.IndexOf('>', end);
                this.position = close < 0 ? this.text.Length : close + 1;
            }
        }

        /// <summary>
        /// Ends the elements that the start of the given element ends in HTML.
        /// </summary>
        private void CloseImplied(string name)
        {
            if (ClosesParagraph.Contains(name))
            {
                this.CloseIfOpen("p", "div", "td", "th", "li", "table", "body");
            }

            if (name == "li")
            {
                // In "<ul><li>a<li>b" the second li closes the first, but a li in a nested list
                // stops at its ul or ol and leaves the outer item open.
                this.CloseIfOpen("li", "ul", "ol", "table", "body");
            }
            else if (name == "dt" || name == "dd")
            {
                // A dt or dd ends an open dt and an open dd within the same dl.
                this.CloseIfOpen("dt", "dl", "table", "body");
                this.CloseIfOpen("dd", "dl", "table", "body");
            }
            else if (name == "td" || name == "th")
            {
                // A new cell ends the open cell of the same row.
                this.CloseIfOpen("td", "tr", "table", "body");
                this.CloseIfOpen("th", "tr", "table", "body");
            }
            else if (name == "tr")
            {
                // A new row ends the open cell and row of the same table.
                this.CloseIfOpen("td", "table", "body");
                this.CloseIfOpen("th", "table", "body");
                this.CloseIfOpen("tr", "table", "body");
            }
            else if (name == "thead" || name == "tbody" || name == "tfoot")
            {
                // A new table section ends the open cell, row and section.
                this.CloseIfOpen("td", "table", "body");
                this.CloseIfOpen("th", "table", "body");
                this.CloseIfOpen("tr", "table", "body");
                this.CloseIfOpen("thead", "table", "body");
                this.CloseIfOpen("tbody", "table", "body");
                this.CloseIfOpen("tfoot", "table", "body");
            }
            else if (name == "option")
            {
                // A new option ends the open option within the same select.
                this.CloseIfOpen("option", "select", "body");
            }
        }

        /// <summary>
        /// Closes the nearest open element with the name, unless one of the boundary elements comes first.
        /// </summary>
        private void CloseIfOpen(string name, params string[] boundaries)
        {
            // Walks from the innermost element down to index 1, so body is never removed. The
            // match and everything opened inside it are popped together: with body>p>b open,
            // closing p pops both.
            for (int i = this.open.Count - 1; i > 0; i--)
            {
                string openName = this.open[i].NodeName;
                if (openName == name)
                {
                    this.open.RemoveRange(i, this.open.Count - i);
                    return;
                }

                // A boundary element nearer than the match stops the search with nothing closed.
                if (boundaries.Contains(openName))
                {
                    return;
                }
            }
        }

        private void CloseElement(string name)
        {
            // These end tags are ignored, so content after "</body>" still goes into body.
            if (name == "body" || name == "html" || name == "head")
            {
                return;
            }

            // An end tag </br> adds a br element, as browsers read it.
            if (name == "br")
            {
                this.Current.AppendChild(new DomNode(NodeType.ELEMENT_NODE, "br", null));
                return;
            }

            // Pops the nearest open element with this name and everything inside it: with body>b>i
            // open, "</b>" pops i and b.
            for (int i = this.open.Count - 1; i > 0; i--)
            {
                if (this.open[i].NodeName == name)
                {
                    this.open.RemoveRange(i, this.open.Count - i);
                    return;
                }

                // The search does not cross an open table unless the table itself is being closed,
                // so "</div>" inside a cell leaves a div outside the table open.
                if (this.open[i].NodeName == "table" && name != "table")
                {
                    break;
                }
            }

            // An end tag that matched nothing changes no element and only leaves a remark.
            this.messages.Add("The end tag </" + name + "> closes no open element.");
        }
    }
}
