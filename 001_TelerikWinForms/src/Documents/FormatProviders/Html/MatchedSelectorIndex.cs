/*
 * Holds three integer indices for a matched selector; they are set once by the constructor and are
 * read-only from outside the class.
 */
namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    class MatchedSelectorIndex
    {
        public int DepthIndex { get; private set; }
        public int SelectorIndex { get; private set; }
        public int PartIndex { get; private set; }

        /// <summary>
        /// Parameters share the property names, so the assignments need "this." to reach the
        /// properties.
        /// </summary>
        public MatchedSelectorIndex(int DepthIndex, int SelectorIndex, int PartIndex)
        {
            this.DepthIndex = DepthIndex;
            this.SelectorIndex = SelectorIndex;
            this.PartIndex = PartIndex;
        }
    }
}
