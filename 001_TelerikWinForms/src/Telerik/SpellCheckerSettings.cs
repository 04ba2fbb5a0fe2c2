namespace Telerik
.WinForms.Documents.Proofing
{
    /// <summary>
    /// Settings for spell checking.
    /// </summary> 
    public class SpellCheckerSettings
    {
        /// <summary>
        /// Specifies whether the words in uppercase will be spell checked.
        /// </summary>
        public bool SpellCheckUppercaseWords { get; set; }

        /// <summary>
        /// Specifies whether the words containing digits will be spell checked.
        /// </summary>
        public bool SpellCheckWordsWithNumbers { get; set; }
    }
}
