/*
 * Token kinds read from a field code: plain text or a field.
 */
namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    internal enum FieldCodeTokenType
    {
        Text,
        Field
    }
}
