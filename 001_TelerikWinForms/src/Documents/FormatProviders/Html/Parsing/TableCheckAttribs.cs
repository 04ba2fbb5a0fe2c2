/*
 * Validates a table element by checking attribute uniqueness, running each attribute's own check,
 * and noting whether a summary attribute appeared. If summary is absent and the doctype is neither
 * HTML 2.0 nor 3.2, it flags the lexer's access state and reports an attribute error. For XML
 * output, a border attribute with no value is given the value "1".
 */
namespace Telerik.WinForms.Documents.FormatProviders.Html.Parsing
{
    using System;

    internal class TableCheckAttribs : ICheckAttribs
    {
        private const int MissingSummary = 4;
        private const int MissingAttribute = 2;

        #region ICheckAttribs Members

        public virtual void Check(Lexer lexer, Node node)
        {
            bool summary = false;
            node.CheckUniqueAttributes(lexer);

            AttVal attval = node.Attributes;
            while (attval != null)
            {
                Attribute attribute = attval.CheckAttribute(lexer, node);
                if (attribute == AttributeTable.AttrSummary)
                {
                    summary = true;
                }

                attval = attval.Next;
            }

            if (!summary && lexer.doctype != HtmlVersion.Html20 && lexer.doctype != HtmlVersion.Html32)
            {
                // The OR adds this flag while keeping any flags already set.
                lexer.badAccess |= MissingSummary;
                Report.AttrError(lexer, node, "summary", MissingAttribute);
            }

            if (lexer.Options.XmlOut)
            {
                attval = node.GetAttrByName("border");
                if (attval != null && attval.Val == null)
                {
                    attval.Val = "1";
                }
            }
        }
        #endregion
    }
}
