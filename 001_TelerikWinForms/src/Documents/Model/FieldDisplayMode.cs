namespace Telerik.WinForms.Documents.Model
{
    public enum FieldDisplayMode
    {
        Code,
        Result,
        DisplayName,
    }
}
