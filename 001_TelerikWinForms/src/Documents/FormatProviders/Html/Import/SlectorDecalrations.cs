using System.Collections.Generic;
using Telerik.WinForms.Documents.FormatProviders.Html.CSS;

namespace Telerik.WinForms.Documents.FormatProviders.Html.Import
{
    /// <summary>
    /// A selector of a style sheet rule with the rule's declarations, while the importer turns rules into styles.
    /// </summary>
    internal class SlectorDecalrations
    {
        public SlectorDecalrations(Selector selector, IEnumerable<Declaration> decalrations)
        {
            this.Selector = selector;
            this.Decalrations = decalrations;
        }

        public Selector Selector { get; private set; }

        public IEnumerable<Declaration> Decalrations { get; private set; }
    }
}
