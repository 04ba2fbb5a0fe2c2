/*
 * Holds the parsed HTML tree. Each DomNode keeps its children and attributes in two lists and
 * serves them through the INode, INodeList and INamedNodeMap views. Attributes are themselves
 * DomNodes of attribute type, stored under lower-case names, and the first value set for a name is
 * kept. ChildNodes is the node itself and so follows later appends, while Attributes, Children and
 * GetElementsByTagName return copies taken at the time of the call. ToString(StringBuilder) writes
 * a subtree back as HTML text, escaping text and attribute values.
 */
using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom
{
    /// <summary>
    /// The nodes HtmlParser builds.
    /// </summary>
    internal class DomNode : INode, INodeList, INamedNodeMap
    {
        /// <summary>
        /// Children in document order; AppendChild adds to this list and sets the child's Parent.
        /// </summary>
        private readonly List<DomNode> children = new List<DomNode>();
        /// <summary>
        /// Attribute nodes, each added by SetAttribute under a lower-case name.
        /// </summary>
        private readonly List<DomNode> attributes = new List<DomNode>();

        public DomNode(NodeType type, string name, string value)
        {
            this.NodeType = type;
            this.NodeName = name;
            this.NodeValue = value;
        }

        public string NodeName { get; private set; }

        /// <summary>
        /// Settable within the assembly so the parser can extend a text node when more text follows
        /// it.
        /// </summary>
        public string NodeValue { get; internal set; }

        public NodeType NodeType { get; private set; }

        public DomNode Parent { get; private set; }

        public INode ParentNode
        {
            get { return this.Parent; }
        }

        public INode FirstChild
        {
            get { return this.children.Count > 0 ? this.children[0] : null; }
        }

        public INodeList ChildNodes
        {
            get { return this; }
        }

        public INamedNodeMap Attributes
        {
            // A new list is built on each read, so it does not follow later SetAttribute calls.
            get { return new NodeList(this.attributes.Cast<INode>().ToList()); }
        }

        /// <summary>
        /// The live child list, which the parser reads to find the last child.
        /// </summary>
        internal List<DomNode> ChildList
        {
            get { return this.children; }
        }

        int INodeList.Length
        {
            get { return this.children.Count; }
        }

        INode INodeList.Item(int index)
        {
            // An index outside 0..Length-1 throws, as List indexing does.
            return this.children[index];
        }

        int INamedNodeMap.Length
        {
            get { return this.attributes.Count; }
        }

        INode INamedNodeMap.Item(int index)
        {
            return this.attributes[index];
        }

        public bool HasAttributes()
        {
            return this.attributes.Count > 0;
        }

        public string GetAttributeValue(string name)
        {
            // Both the lookup and the stored names are lower-case, so "CLASS" and "class" find the
            // same attribute.
            string lower = name.ToLowerInvariant();
            DomNode attribute = this.attributes.FirstOrDefault(a => a.NodeName == lower);
            return attribute != null ? attribute.NodeValue : null;
        }

        public void SetAttribute(string name, string value)
        {
            string lower = name.ToLowerInvariant();
            // A name already present keeps its first value; a later duplicate, as in two href
            // attributes on one tag, is ignored.
            if (this.GetAttributeValue(lower) == null)
            {
                this.attributes.Add(new DomNode(NodeType.ATTRIBUTE_NODE, lower, value));
            }
        }

        public void AppendChild(DomNode child)
        {
            // Parent is set, but the child is not removed from any earlier parent's list.
            child.Parent = this;
            this.children.Add(child);
        }

        public IEnumerable<INode> Children()
        {
            // Returns a copy, so the caller may change the tree while looping over it.
            return this.children.ToList();
        }

        public IEnumerable<DomNode> Descendants()
        {
            // Lazy depth-first pre-order: a node comes before its own descendants, which come
            // before its next sibling, i.e. document order.
            foreach (DomNode child in this.children)
            {
                yield return child;
                foreach (DomNode descendant in child.Descendants())
                {
                    yield return descendant;
                }
            }
        }

        public override string ToString()
        {
            // Short form for display: "<p>" for an element, the value for any other node.
            return this.NodeType == NodeType.ELEMENT_NODE ? "<" + this.NodeName + ">" : this.NodeValue;
        }

        public void ToString(System.Text.StringBuilder output)
        {
            switch (this.NodeType)
            {
                case NodeType.ELEMENT_NODE:
                    output.Append('<').Append(this.NodeName);
                    foreach (DomNode attribute in this.attributes)
                    {
                        output.Append(' ').Append(attribute.NodeName).Append("=\"").Append(Escape(attribute.NodeValue, true)).Append('"');
                    }

                    output.Append('>');
                    // Void elements end after the start tag, with neither content nor end tag.
                    if (HtmlParser.IsVoidElement(this.NodeName))
                    {
                        return;
                    }

                    foreach (DomNode child in this.children)
                    {
                        child.ToString(output);
                    }

                    output.Append("</").Append(this.NodeName).Append('>');
                    break;
                case NodeType.TEXT_NODE:
                    output.Append(Escape(this.NodeValue, false));
                    break;
                case NodeType.COMMENT_NODE:
                    // Comment text is written unescaped between the comment markers.
                    output.Append("<!--").Append(this.NodeValue).Append("-->");
                    break;
                // The document and every other node type write only their children, so attribute
                // and processing-instruction nodes write nothing.
                default:
                    foreach (DomNode child in this.children)
                    {
                        child.ToString(output);
                    }

                    break;
            }
        }

        private static string Escape(string text, bool isAttribute)
        {
            if (string.IsNullOrEmpty(text))
            {
                return string.Empty;
            }

            // & is replaced first so that the & of the entities made next is not escaped again:
            // "a<b&c" gives "a&lt;b&amp;c". Quotes are escaped only in attribute values, which are
            // written inside double quotes.
            string escaped = text.Replace("&", "&amp;").Replace("<", "&lt;").Replace(">", "&gt;");
            return isAttribute ? escaped.Replace("\"", "&quot;") : escaped;
        }
    }

    /// <summary>
    /// A fixed list of nodes.
    /// </summary>
    internal class NodeList : INodeList, INamedNodeMap
    {
        private readonly IList<INode> nodes;

        public NodeList(IList<INode> nodes)
        {
            this.nodes = nodes;
        }

        public int Length
        {
            get { return this.nodes.Count; }
        }

        public INode Item(int index)
        {
            return this.nodes[index];
        }

        public IEnumerable<INode> Children()
        {
            // Returns the wrapped list itself, not a copy.
            return this.nodes;
        }
    }

    /// <summary>
    /// The root of a parsed HTML document.
    /// </summary>
    internal class DomDocument : DomNode, IDocument
    {
        public DomDocument()
            : base(NodeType.DOCUMENT_NODE, "#document", null)
        {
        }

        public INodeList GetElementsByTagName(string tagName)
        {
            string lower = tagName.ToLowerInvariant();
            // Matches lower-case names, so "TD" finds every td element in document order; the
            // result is fixed at the time of the call.
            return new NodeList(this.Descendants().Where(n => n.NodeType == NodeType.ELEMENT_NODE && n.NodeName == lower).Cast<INode>().ToList());
        }
    }
}
