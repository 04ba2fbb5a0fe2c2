using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Import.CssEngine
{
	//Represents a simple tree node which is used when applying CSS styles to an element.
	//For each node a result NodeClassInfo representing the style properties which will be applied is built.
    class NodeClassInfo
    {
        /// <summary>
        /// The node whose resulting styles are collected; set once here.
        /// </summary>
        public INode Node { get; private set; }

        /// <summary>
        /// Left null until the style pass assigns the character and paragraph styles.
        /// </summary>
        public StyleDefinition CharacterStyle { get; set; }
        public StyleDefinition ParagraphStyle { get; set; }

        public NodeClassInfo(INode node)
        {
            Node = node;
        }
    }
}
