/*
 * Field code expression node that also exposes the text of its argument.
 */
namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public interface IFieldArgumentNode : IFieldCodeExpressionNode
    {
        string Text { get; }
    }
}
