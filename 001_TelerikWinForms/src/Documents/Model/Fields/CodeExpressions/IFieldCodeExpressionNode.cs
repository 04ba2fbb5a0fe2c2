/*
 * Node of a field code expression that can be produced both as a string and as a sequence of
 * inlines.
 */
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public interface IFieldCodeExpressionNode
    {
        string GetCodeExpressionString();
        IEnumerable<Inline> GetCodeExpressionFragment();
    }
}
