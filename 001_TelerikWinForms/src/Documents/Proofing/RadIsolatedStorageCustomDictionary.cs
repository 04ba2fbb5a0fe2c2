using System;
using System.Collections.Generic;
using System.Linq;
using System.IO;
using System.IO.IsolatedStorage;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Represents a type of a spell checking custom dictionary that is persisted as a file in the isolate storage.
    /// </summary>
    public class RadIsolatedStorageCustomDictionary : RadDictionary, ICustomWordDictionary, IDisposable
    {
        public static readonly string DefaultDictionaryName = "CustomDictionary.txt";
        public static readonly IsolatedStorageScope DefaultIsolatedStorageScope = IsolatedStorageScope.Application;

        string customDictionaryName;
        IsolatedStorageFile isolatedStorageFile;

        /// <summary>
        /// Gets or sets a value indicating whether to automatically update IsolatedStorageFile whenever added or removed words.
        /// </summary>
        /// <value>
        ///   <c>true</c> if auto update isolated storage]; otherwise, <c>false</c>.
        /// </value>
        public bool AutoUpdateIsolatedStorage
        {
            get;
            set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RadIsolatedStorageCustomDictionary" /> class.
        /// </summary>
        public RadIsolatedStorageCustomDictionary()
            : this(DefaultIsolatedStorageScope, DefaultDictionaryName)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RadIsolatedStorageCustomDictionary" /> class.
        /// Utilizes the defaut dictionary name.
        /// </summary>
        public RadIsolatedStorageCustomDictionary(IsolatedStorageScope storageScope)
            : this(storageScope, DefaultDictionaryName)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RadIsolatedStorageCustomDictionary" /> class.
        /// Utilizes the default storage scope.
        /// </summary>
        public RadIsolatedStorageCustomDictionary(string customDictionaryName) :
            this(DefaultIsolatedStorageScope, customDictionaryName)
        {
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="RadIsolatedStorageCustomDictionary" /> class.
        /// </summary>
        public RadIsolatedStorageCustomDictionary(IsolatedStorageScope storageScope, string customDictionaryName)
        {
            switch (storageScope)
            {
                case IsolatedStorageScope.Application:
                    // Only the assembly-level user store is supported; any other scope throws.
                    this.isolatedStorageFile = IsolatedStorageFile.GetUserStoreForAssembly();
                    break;
                default:
                    throw new NotSupportedException("This StorageScope is not available under the current platform.");
            }

            this.customDictionaryName = customDictionaryName;
            // This is set before reading, but ReadIsolatedStorage uses AddWordInternal, so loading
            // never rewrites the file.
            this.AutoUpdateIsolatedStorage = true;

            //Add words from stream
            this.ReadIsolatedStorage();
        }

        void ReadIsolatedStorage()
        {
            if (this.isolatedStorageFile.FileExists(this.customDictionaryName))
            {
                using (IsolatedStorageFileStream fileStream = new IsolatedStorageFileStream(this.customDictionaryName, FileMode.Open, this.isolatedStorageFile))
                {
                    using (StreamReader reader = new StreamReader(fileStream))
                    {
                        string word;
                        while ((word = reader.ReadLine()) != null)
                        {
                            // Blank lines are skipped, so an empty word is never loaded.
                            if (word != string.Empty)
                            {
                                this.AddWordInternal(word);
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Updates the changes in the IsolatedStorageFile.
        /// </summary>
        public void UpdateIsolatedStorage()
        {
            // FileMode.Create truncates the file, so every update rewrites the whole list.
            using (IsolatedStorageFileStream fileStream = new IsolatedStorageFileStream(this.customDictionaryName, FileMode.Create, this.isolatedStorageFile))
            {
                using (StreamWriter writer = new StreamWriter(fileStream))
                {
                    foreach (string word in this.WordsList)
                    {
                        writer.WriteLine(word);
                    }
                }
            }
        }

        bool AddWordInternal(string word)
        {
            if (!this.ContainsWord(word))
            {
                DoubleMetaphone engine = new DoubleMetaphone();

                string primary = engine.Encode(word, false);
                string alternate = engine.Encode(word, true);

                this.WordsList.Add(word);

                this.AddWordToMetaphoneDictionaries(word, primary, alternate);

                return true;
            }

            return false;
        }
        /// <summary>
        /// Adds a word to the dictionary.
        /// </summary>
        /// <param name="word">The word.</param>
        public void AddWord(string word)
        {
            // Words are stored lower-cased, so adding "Paris" stores "paris".
            string lowerCase = word.ToLower();

            if (this.AddWordInternal(lowerCase))
            {
                if (this.AutoUpdateIsolatedStorage)
                {
                    this.UpdateIsolatedStorage();
                }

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
                // The metaphone keys must be read before removal, because removing the word drops
                // its entry.
                string primaryKey = this.metaphoneByWord[lowerCase].Item1;
                string alternateKey = this.metaphoneByWord[lowerCase].Item2;

                this.WordsList.Remove(lowerCase);

                this.RemoveWordFromMetaphoneDictionaries(lowerCase, primaryKey, alternateKey);

                if (this.AutoUpdateIsolatedStorage)
                {
                    this.UpdateIsolatedStorage();
                }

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

                if (this.AutoUpdateIsolatedStorage)
                {
                    this.UpdateIsolatedStorage();
                }

                this.OnDataChanged();
            }
        }

        /// <summary>
        /// Performs application-defined tasks associated with freeing, releasing, or resetting unmanaged resources.
        /// </summary>
        public void Dispose()
        {
            this.isolatedStorageFile.Dispose();
        }
    }
}
