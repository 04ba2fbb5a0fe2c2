using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Represents an interface used to find words in the dictionaries.
    /// </summary>
    public interface IWordDictionary
    {
        /// <summary>
        /// All words in the dictionary.
        /// </summary>
        IEnumerable<string> Words { get; }

        /// <summary>
        /// Returns whether the dictionary holds the word.
        /// </summary>
        bool ContainsWord(string word);

        /// <summary>
        /// Gets a phonetic (sound-based) index for a specified word, to facilitate spell checking.
        /// </summary>
        string GetMetaphoneKey(string word);

        /// <summary>
        /// Gets all words of the dictionary which have metaphone key equal to the specified word.
        /// </summary>
        IEnumerable<string> GetWordsByMetaphoneKey(string word);
    }
}
