/*
 * Collection of Header parts; CreateInstance yields a new, empty Headers collection.
 */
namespace Telerik.WinForms.Documents.Model
{
    public class Headers : HeadersFootersBase<Header>
    {
        public override HeadersFootersBase<Header> CreateInstance()
        {
            return new Headers();
        }
    }
}
