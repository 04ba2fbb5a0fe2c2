namespace Telerik.WinForms.Documents.Model
{
    public enum FieldDisplayMode
    {
        Code,
        Result,
        DisplayName,
        // A field that shows what the document's FieldsDisplayMode says.
        Default,
    }
}
