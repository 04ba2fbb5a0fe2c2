/*
 * A footer with the shared header/footer behavior, whose CreateInstance gives an empty Footer for
 * deep copies.
 */
namespace Telerik.WinForms.Documents.Model
{
    public class Footer : HeaderFooterBase
    {
        public Footer()
        {
        }

        public Footer(Footer footer)
            : base(footer)
        {
        }

        public override HeaderFooterBase CreateInstance()
        {
            return new Footer();
        }
    }
}
