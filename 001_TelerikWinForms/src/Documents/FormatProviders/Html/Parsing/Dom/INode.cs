using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom
{
    /// <summary>
    /// A node of a parsed HTML document: an element (NodeName is its lower-case tag name), a text, a comment or an
    /// attribute (NodeName and NodeValue are its name and value).
    /// </summary>
    public interface INode
    {
        string NodeName { get; }

        string NodeValue { get; }

        NodeType NodeType { get; }

        INode ParentNode { get; }

        INode FirstChild { get; }

        INodeList ChildNodes { get; }

        INamedNodeMap Attributes { get; }

        bool HasAttributes();

        /// <summary>
        /// The value of the attribute with the given name (any case), or null when the element has none.
        /// </summary>
        string GetAttributeValue(string name);

        IEnumerable<INode> Children();

        /// <summary>
        /// Writes the node as HTML (an element with its attributes and content).
        /// </summary>
        void ToString(System.Text.StringBuilder output);
    }

    public interface INodeList
    {
        int Length { get; }

        INode Item(int index);

        IEnumerable<INode> Children();
    }

    public interface INamedNodeMap
    {
        int Length { get; }

        INode Item(int index);
    }

    public interface IDocument : INode
    {
        /// <summary>
        /// The elements with the given tag name, in document order.
        /// </summary>
        INodeList GetElementsByTagName(string tagName);
    }

    public enum NodeType
    {
        ELEMENT_NODE = 1,
        ATTRIBUTE_NODE = 2,
        TEXT_NODE = 3,
        CDATA_SECTION_NODE = 4,
        ENTITY_REFERENCE_NODE = 5,
        ENTITY_NODE = 6,
        PROCESSING_INSTRUCTION_NODE = 7,
        COMMENT_NODE = 8,
        DOCUMENT_NODE = 9,
        DOCUMENT_TYPE_NODE = 10,
        DOCUMENT_FRAGMENT_NODE = 11,
        NOTATION_NODE = 12,
    }
}
