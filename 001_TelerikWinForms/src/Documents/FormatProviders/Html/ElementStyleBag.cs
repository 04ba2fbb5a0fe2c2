/*
 * Holds the CSS properties for one DOM node together with their origin and, for stylesheet rules,
 * the selector they came from. The raw input, either an inline style string or a single
 * declaration, is kept unparsed until Properties is first read. At that point ProcessStyle parses
 * it into a CssDeclarationCollection, and the result is reused on later reads. The single-node
 * constructor skips parsing and starts with an empty, writable collection.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;
using Telerik.WinForms.Documents.FormatProviders.Html.Parsing.Dom;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    internal class ElementStyleBag
    {
        private string originalStyleValue;
        
        private Declaration originalDeclaration;

        private bool styleProcessed;

        private Selector sourceSelector;
        
        private CssDeclarationCollection properties;

        private DeclarationOrigin origin;

        private INode targetNode;

        public DeclarationOrigin Origin
        {
            get
            {
                return this.origin;
            }
        }
        
        public INode TargetNode
        {
            get
            {
                return this.targetNode;
            }
        }

        public IDictionary<string, StyleClassPropertyDeclarationBase> Properties
        {
            get
            {
                // The first read does the parsing; later reads return the same dictionary, so
                // entries written through it persist.
                if (!this.styleProcessed)
                {
                    this.ProcessStyle();
                    this.styleProcessed = true;
                }

                return this.properties.Properties;
            }
        }
        
        public Selector SourceSelector
        {
            get
            {
                return this.sourceSelector;
            }
        }

        public ElementStyleBag(DeclarationOrigin origin, INode targetNode, string originalStyleValue)
        {
            this.origin = origin;
            this.targetNode = targetNode;
            this.originalStyleValue = originalStyleValue;
        }

        /// <summary>
        /// Used for a declaration taken from a stylesheet rule. originalStyleValue stays null, so
        /// ProcessStyle takes the declaration branch.
        /// </summary>
        public ElementStyleBag(DeclarationOrigin origin, INode targetNode, Declaration styleDeclaration, Selector selector)
        {
            this.origin = origin;
            this.targetNode = targetNode;
            this.originalDeclaration = styleDeclaration;
            this.sourceSelector = selector;
        }

        public ElementStyleBag(INode targetNode)
        {
            this.origin = DeclarationOrigin.DefaultStylesheet;
            this.targetNode = targetNode;
            this.styleProcessed = true;
            this.properties = new CssDeclarationCollection();
        }

        private void ProcessStyle()
        {
            this.properties = new CssDeclarationCollection();
            if (this.originalDeclaration != null)
            {
                this.properties.AddDeclaration(this.originalDeclaration);
            }
            else
            {
                // Splits the inline style on ';'. For example, 'color:red;font-size:12px;' gives
                // two declarations plus a trailing empty piece, which is skipped. Whitespace-only
                // pieces still go to the parser.
                foreach (string styleDeclaration in this.originalStyleValue.Split(';'))
                {
                    if (!string.IsNullOrEmpty(styleDeclaration))
                    {
                        Declaration declaration = Parser.ParseDeclaration(styleDeclaration);
                        this.properties.AddDeclaration(declaration);
                    }
                }
            }

            this.styleProcessed = true;
        }

        public void AddPropertyDeclaration(StyleClassPropertyDeclaration declaration)
        {
            // Reads Properties first, so the stored style is parsed before this entry is added. It
            // uses Add, whereas the parsing paths use the indexer.
            this.Properties.Add(declaration.Name, declaration);
        }
    }
}
