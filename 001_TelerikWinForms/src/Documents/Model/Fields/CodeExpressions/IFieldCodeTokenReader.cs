/*
 * Sequential token reader: check HasNext, then Peek to look ahead or Read to consume.
 */
namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    internal interface IFieldCodeTokenReader
    {
        bool HasNext { get; }
        FieldCodeToken Read();
        FieldCodeToken Peek();
    }
}
