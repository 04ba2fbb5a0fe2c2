/*
 * Root of a parsed or built field code: the type node, an optional argument and an ordered list of
 * switches. It renders itself as plain text or as inline spans wrapped in braces, and lets callers
 * look up switches by their characters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public class FieldCodeExpression : FieldNodeWithArgumentBase
    {
        public FieldTypeNode FieldTypeNode { get; set; }

        public List<FieldSwitchNode> SwitchNodes { get; private set; }

        public FieldCodeExpression()
        {
            this.SwitchNodes = new List<FieldSwitchNode>();
        }

        public override string GetCodeExpressionString()
        {
            StringBuilder builder = new StringBuilder();
            // Text order is type, argument, then switches in list order, separated by single
            // spaces; FieldTypeNode must be set before this is called.
            builder.Append(this.FieldTypeNode.GetCodeExpressionString());
            if (this.FieldArgumentNode != null)
            {
                builder.Append(" " + this.FieldArgumentNode.GetCodeExpressionString());
            }
            foreach (var switchNode in SwitchNodes)
            {
                builder.Append(" " + switchNode.GetCodeExpressionString());
            }

            return builder.ToString();
        }

        public override IEnumerable<Inline> GetCodeExpressionFragment()
        {
            List<Inline> result = new List<Inline>();

            // Braces appear only in the fragment form; FieldFragmentTokenReader strips a leading
            // brace from the first span and a trailing one from the last when reading such a
            // fragment back.
            result.Add(new Span("{"));
            result.AddRange(this.FieldTypeNode.GetCodeExpressionFragment());
            if (this.FieldArgumentNode != null)
            {
                result.Add(new Span(" "));
                result.AddRange(this.FieldArgumentNode.GetCodeExpressionFragment());
            }
            foreach (var switchNode in SwitchNodes)
            {
                result.Add(new Span(" "));
                result.AddRange(switchNode.GetCodeExpressionFragment());
            }
            result.Add(new Span("}"));

            return result;
        }

        public FieldSwitchNode GetFieldSwitch(string switchChars)
        {
            // Ordinal, case-sensitive match on the stored characters, which include the backslash
            // when they come from the parser; with duplicates only the first is found.
            return SwitchNodes.Where(t => t.SwitchCharacters == switchChars).FirstOrDefault();
        }

        public bool ContainsSwitch(string switchChars)
        {
            return GetFieldSwitch(switchChars) != null;
        }

        public IFieldArgumentNode GetSwitchArgument(string switchChar)
        {
            FieldSwitchNode node = GetFieldSwitch(switchChar);
            // Null both when the switch is absent and when it is present without an argument.
            if (node == null || node.FieldArgumentNode == null)
            {
                return null;
            }

            return node.FieldArgumentNode;
        }
    }
}
