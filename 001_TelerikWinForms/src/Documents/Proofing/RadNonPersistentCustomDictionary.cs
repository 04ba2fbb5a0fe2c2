using System;
using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Represents a non-persistent spell checking custom dictionary.
    /// </summary>
    public class RadNonPersistentCustomDictionary : RadDictionary, ICustomWordDictionary
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RadNonPersistentCustomDictionary" /> class.
        /// </summary>
        public RadNonPersistentCustomDictionary()
        {
        }

        /// <summary>
        /// Adds a word to the dictionary.
        /// </summary>
        /// <param name="word">The word.</param>
        public void AddWord(string word)
        {
            // Like the isolated storage dictionary, this one stores the word lower-cased,
            // matching the lookup done in RemoveWord.
            word = word.ToLower();

            if (!this.ContainsWord(word))
            {
                DoubleMetaphone engine = new DoubleMetaphone();

                string primary = engine.Encode(word, false);
                string alternate = engine.Encode(word, true);

                this.WordsList.Add(word);

                this.AddWordToMetaphoneDictionaries(word, primary, alternate);

                this.OnDataChanged();
            }
        }

        /// <summary>
        /// Removes a word from the dictionary.
        /// </summary>
        /// <param name="word">The word.</param>
        public void RemoveWord(string word)
        {
            string lowerCase = word.ToLower();

            if (this.ContainsWord(lowerCase))
            {
                string primaryKey = this.metaphoneByWord[lowerCase].Item1;
                string alternateKey = this.metaphoneByWord[lowerCase].Item2;

                this.WordsList.Remove(lowerCase);

                this.RemoveWordFromMetaphoneDictionaries(lowerCase, primaryKey, alternateKey);

                this.OnDataChanged();
            }
        }

        /// <summary>
        /// Clears all words from the dictionary.
        /// </summary>
        public void ClearWords()
        {
            if (this.WordsList.Count > 0)
            {
                this.WordsList.Clear();

                this.wordsByMetaphone.Clear();
                this.wordsByMetaphoneAlternate.Clear();

                this.metaphoneByWord.Clear();

                this.OnDataChanged();
            }
        }
    }
}
