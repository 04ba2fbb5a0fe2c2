using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    /// <summary>
    /// An argument of a field code that is itself a field, e.g. { MERGEFIELD { REF name } }.
    /// </summary>
    public class NestedFieldArgumentNode : IFieldArgumentNode
    {
        public NestedFieldArgumentNode(Field field)
        {
            this.Field = field;
        }

        public Field Field { get; private set; }

        /// <summary>
        /// The text of the nested field's code.
        /// </summary>
        public string Text
        {
            get
            {
                DocumentFragment code = this.Field.CodeFragment;
                return code != null ? code.GetText() : string.Empty;
            }
        }

        public string GetCodeExpressionString()
        {
            return "{ " + this.Text + " }";
        }

        /// <summary>
        /// The nested field as inlines: its start marker, its code and its end marker.
        /// </summary>
        public IEnumerable<Inline> GetCodeExpressionFragment()
        {
            FieldRangeStart start = new FieldRangeStart();
            FieldRangeEnd end = new FieldRangeEnd();
            end.PairWithStart(start);
            start.Field = this.Field;
            yield return start;
            DocumentFragment code = this.Field.CodeFragment;
            if (code != null)
            {
                foreach (Inline inline in code.GetInlines())
                {
                    yield return inline;
                }
            }

            yield return end;
        }
    }
}
