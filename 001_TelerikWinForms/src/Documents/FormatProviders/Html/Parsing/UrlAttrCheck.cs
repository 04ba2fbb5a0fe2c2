/*
 * Checks an attribute value: a missing value is reported as an error and left alone; otherwise,
 * when FixBackslash is on, every backslash becomes a forward slash.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Html.Parsing
{
    using System;

    internal class UrlAttrCheck : IAttrCheck
    {
        private const int MissingAttrValue = 3;

        #region IAttrCheck Members

        public virtual void Check(Lexer lexer, Node node, AttVal attval)
        {
            if (attval.Val == null)
            {
                Report.AttrError(lexer, node, attval.Attribute, MissingAttrValue);
                return;
            }

            if (lexer.Options.FixBackslash)
            {
                attval.Val = attval.Val.Replace('\\', '/');
            }
        }
        #endregion
    }
}
