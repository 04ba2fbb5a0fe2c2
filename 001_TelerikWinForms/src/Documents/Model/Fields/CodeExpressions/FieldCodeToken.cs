/*
 * A token from field code: either a run of text or a nested field, with Type telling which; the
 * other property stays null.
 */
using System;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    internal class FieldCodeToken
    {
        public FieldCodeTokenType Type { get; private set; }
        public string Text { get; private set; }
        public Field Field { get; private set; }

        public FieldCodeToken(string text)
        {
            this.Type = FieldCodeTokenType.Text;
            this.Text = text;
        }

        public FieldCodeToken(Field field)
        {
            this.Type = FieldCodeTokenType.Field;
            this.Field = field;
        }
    }
}
