using System.Collections.Specialized;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Represents the interface for an ignored words dictionary used for spell checking.
    /// </summary>
    public interface IIgnoredWordDictionary : INotifyCollectionChanged
    {
        /// <summary>
        /// RemoveWord returns false when the word was not in the dictionary.
        /// </summary>
        void AddWord(string word);
        bool RemoveWord(string word);
        bool ContainsWord(string word);
        void Clear();
    }
}
