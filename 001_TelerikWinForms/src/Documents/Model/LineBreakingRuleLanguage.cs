namespace Telerik.WinForms.Documents.Model
{
    public enum LineBreakingRuleLanguage
    {
        /// <summary>
        /// None turns off the language-specific line-breaking rules.
        /// </summary>
        None,

        ChineseSimplified,

        ChineseTraditional,

        /// <summary>
        /// Any languages, using hiragana, katakana and kana characters.
        /// </summary>
        Japanese,
        
        /// <summary>
        /// Each language has its own set of no-break characters.
        /// </summary>
        Korean
    }
}
