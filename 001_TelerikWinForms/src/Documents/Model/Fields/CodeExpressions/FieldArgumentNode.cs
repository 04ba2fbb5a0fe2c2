/*
 * Holds one plain-text argument of a field code and writes it back as text or as a one-span
 * fragment.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.FormatProviders.Utils;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public class FieldArgumentNode : IFieldArgumentNode
    {
        public string Text { get; private set; }

        public FieldArgumentNode(string argument)
        {
            // Empty arguments are refused, which is why FieldCodeBuilder skips empty values
            // instead of building a node.
            Guard.ThrowExceptionIfNullOrEmpty(argument, "argument");
            this.Text = argument;
        }

        public string GetCodeExpressionString()
        {
            string str = WordHelper.AddSlashes(Text);
            bool containsSpaces = false;
            for (int i = 0; i < str.Length; i++)
            {
                if (char.IsWhiteSpace(str[i]))
                {
                    containsSpaces = true;
                    break;
                }
            }

            // Whitespace would make the tokenizer split the value into several tokens; wrapping it
            // in quotes, which open a value after whitespace, keeps it one token when parsed back.
            if (containsSpaces)
            {
                str = "\"" + str + "\"";
            }

            return str;
        }

        public IEnumerable<Inline> GetCodeExpressionFragment()
        {
            return Enumerable.Repeat<Inline>(new Span(GetCodeExpressionString()), 1);
        }
    }
}
