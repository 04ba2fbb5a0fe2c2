namespace Telerik.WinForms.Documents.Model.Notes
{
    public class Note
    {
    }
}
