/*
 * The field type name at the head of field code, stored upper-cased.
 */
using System;
using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public class FieldTypeNode : IFieldCodeExpressionNode
    {

        public string Text { get; private set; }

        public FieldTypeNode(string fieldType)
        {
            if (string.IsNullOrEmpty(fieldType))
            {
                throw new ArgumentException("fieldType");
            }

            // Upper-casing here lets parsed names like mergefield match the upper-cased keys in
            // CodeBasedFieldFactory, and written code always shows the type in capitals.
            this.Text = fieldType.ToUpper();
        }

        public string GetCodeExpressionString()
        {
            return this.Text;
        }

        public IEnumerable<Inline> GetCodeExpressionFragment()
        {
            return Enumerable.Repeat<Inline>(new Span(GetCodeExpressionString()), 1);
        }
    }
}
