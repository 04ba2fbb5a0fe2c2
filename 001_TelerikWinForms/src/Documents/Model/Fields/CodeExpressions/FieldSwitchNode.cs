/*
 * A switch within field code, stored as its characters plus an optional argument, rendered as text
 * or inlines.
 */
using System;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public class FieldSwitchNode : FieldNodeWithArgumentBase
    {
        /// <summary>
        /// Switch characters and argument are joined with one space, the separator the tokenizer
        /// splits on.
        /// </summary>
        private static readonly string StringFormatting = "{0} {1}";

        /// <summary>
        /// Stored exactly as passed; the parser passes token text including the leading backslash,
        /// which is what GetFieldSwitch compares against.
        /// </summary>
        public string SwitchCharacters { get; private set; }

        public FieldSwitchNode(string switchCharacters)
        {
            this.SwitchCharacters = switchCharacters;
        }

        public override string GetCodeExpressionString()
        {
            if (this.FieldArgumentNode == null)
            {
                return this.SwitchCharacters;
            }

            return string.Format(FieldSwitchNode.StringFormatting, this.SwitchCharacters, this.FieldArgumentNode.GetCodeExpressionString());
        }

        public override IEnumerable<Inline> GetCodeExpressionFragment()
        {
            // Iterator method: new spans are created each time the sequence is enumerated.
            yield return new Span(this.SwitchCharacters);
            if (this.FieldArgumentNode != null)
            {
                yield return new Span(" ");
                foreach (var inline in this.FieldArgumentNode.GetCodeExpressionFragment())
                {
                    yield return inline;
                }
            }
        }
    }
}
