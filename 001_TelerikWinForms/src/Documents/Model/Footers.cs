/*
 * Set of first, default and even footers; CreateInstance gives empty Footers for deep copies.
 */
namespace Telerik.WinForms.Documents.Model
{
    public class Footers : HeadersFootersBase<Footer>
    {
        public override HeadersFootersBase<Footer> CreateInstance()
        {
            return new Footers();
        }

        public Footers()
        {
        }
    }
}
