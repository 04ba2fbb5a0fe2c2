/*
 * Checks a table cell's attributes for uniqueness, and if width or height is present, clears HTML
 * 4.0 Strict from the lexer's possible versions.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Html.Parsing
{
    internal class TableCellCheckTableCheckAttribs : ICheckAttribs
    {
        #region ICheckAttribs Members

        public virtual void Check(Lexer lexer, Node node)
        {
            node.CheckUniqueAttributes(lexer);
            if (node.GetAttrByName("width") != null || node.GetAttrByName("height") != null)
            {
                lexer.versions &= ~HtmlVersion.Html40Strict;
            }
        }

        #endregion
    }
}
