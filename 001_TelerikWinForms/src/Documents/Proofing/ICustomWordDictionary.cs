using System;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Represents the interface for a custom word dictionary used for spell checking.
    /// </summary>
    public interface ICustomWordDictionary : IWordDictionary
    {
        /// <summary>
        /// Changes raise DataChanged so spell-check results can be refreshed.
        /// </summary>
        void AddWord(string word);
        void RemoveWord(string word);
        void ClearWords();

        /// <summary>
        /// Invoked when the data in the <see cref="RadSpellChecker"/> is changed, for example when words are added or removed from a <see cref="ICustomWordDictionary"/>.
        /// </summary>
        event EventHandler DataChanged;
    }
}
