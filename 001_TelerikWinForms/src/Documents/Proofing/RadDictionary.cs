/*
 * Keeps a word list whose entries each carry two phonetic keys, a primary and an alternate,
 * indexed both ways. Entries come from lines of the form word:key:alternate, read from a stream or
 * a sequence. A word maps to its key pair, and each key maps to a list of words sharing it.
 * Derived classes can supply lazy loading through EnsureDictionaryLoadedOverride, which lookups
 * trigger once under a lock.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Proofing
{
    public class RadDictionary : IWordDictionary
    {
        private static readonly string[] emptyStringArray = new string[] {};
        /// <summary>
        /// Its keys are the distinct words; a word added twice keeps the later key pair.
        /// </summary>
        protected Dictionary<string, Tuple<string, string>> metaphoneByWord;
        protected Dictionary<string, List<string>> wordsByMetaphone;
        /// <summary>
        /// Filled but not read here; GetWordsByMetaphoneKey uses only the primary index.
        /// </summary>
        protected Dictionary<string, List<string>> wordsByMetaphoneAlternate;

        [Obsolete("This field is obsolete as it is not CLS compliant. Please use the WordsList property")]
        [CLSCompliant(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        protected List<string> words;

        protected bool DictionaryLoaded { get; private set; }

        /// <summary>
        /// Enumerates distinct words from the key map rather than WordsList, which can contain
        /// duplicates.
        /// </summary>
        public IEnumerable<string> Words
        {
            get
            {
                this.EnsureDictionaryLoaded();
                return this.metaphoneByWord.Keys;
            }
        }

        protected List<string> WordsList
        {
            get
            {
                return this.words;
            }
            set
            {
                this.words = value;
            }
        }

        public RadDictionary() : this(0)
        {
        }

        public RadDictionary(int expectedSize)
        {
            this.Init(expectedSize);
        }

        protected void Init(int expectedSize)
        {
            this.WordsList = new List<string>(expectedSize);
            // Sized at a third over the expected count, so 30000 expected words give an initial
            // capacity of 40000.
            this.metaphoneByWord = new Dictionary<string, Tuple<string, string>>(expectedSize * 4 / 3);

            // Both key indexes start at 65536 buckets whatever the expected size.
            this.wordsByMetaphone = new Dictionary<string, List<string>>(64 * 1024);
            this.wordsByMetaphoneAlternate = new Dictionary<string, List<string>>(64 * 1024);
        }

        protected void Load(IEnumerable<string> entries)
        {
            foreach (string entry in entries)
            {
                // An entry with fewer than three colon-separated parts throws
                // IndexOutOfRangeException, and parts after the third are ignored.
                string[] tokens = entry.Split(':');
                string word = tokens[0];
                string metaphone = tokens[1];
                string metaphoneAlternate = tokens[2];
                this.WordsList.Add(word);

                this.AddWordToMetaphoneDictionaries(word, metaphone, metaphoneAlternate);
            }
        }

        /// <summary>
        /// A word added twice is listed twice under its keys, while the word map holds a single
        /// pair.
        /// </summary>
        protected void AddWordToMetaphoneDictionaries(string word, string metaphone, string metaphoneAlternate)
        {
            if (!this.wordsByMetaphone.ContainsKey(metaphone))
            {
                this.wordsByMetaphone[metaphone] = new List<string>();
            }
            this.wordsByMetaphone[metaphone].Add(word);

            if (!this.wordsByMetaphoneAlternate.ContainsKey(metaphoneAlternate))
            {
                this.wordsByMetaphoneAlternate[metaphoneAlternate] = new List<string>();
            }
            this.wordsByMetaphoneAlternate[metaphoneAlternate].Add(word);

            this.metaphoneByWord[word] = new Tuple<string, string>(metaphone, metaphoneAlternate);
        }

        /// <summary>
        /// Throws KeyNotFoundException if either key was never added, and removes only one
        /// occurrence of the word from each list.
        /// </summary>
        protected void RemoveWordFromMetaphoneDictionaries(string word, string metaphone, string metaphoneAlternate)
        {
            this.wordsByMetaphone[metaphone].Remove(word);
            this.wordsByMetaphoneAlternate[metaphoneAlternate].Remove(word);
            this.metaphoneByWord.Remove(word);
        }

        public bool ContainsWord(string word)
        {
            this.EnsureDictionaryLoaded();
            return this.metaphoneByWord.ContainsKey(word);
        }

        public string GetMetaphoneKey(string word)
        {
            this.EnsureDictionaryLoaded();
            Tuple<string, string> tuple;
            if (this.metaphoneByWord.TryGetValue(word, out tuple))
            {
                return tuple.Item1;
            }
            return "";
        }

        /// <summary>
        /// The argument is used as a primary key, not a word; the stored list itself is returned,
        /// so changes to it alter the index.
        /// </summary>
        public IEnumerable<string> GetWordsByMetaphoneKey(string word)
        {
            this.EnsureDictionaryLoaded();
            List<string> list;
            if (this.wordsByMetaphone.TryGetValue(word, out list))
            {
                return list;
            }
            return emptyStringArray;
        }

        public void Load(Stream stream)
        {
            List<string> words = new List<string>();
            // Disposing the reader also closes the given stream.
            using (StreamReader reader = new StreamReader(stream))
            {
                string line;
                while ((line = reader.ReadLine()) != null)
                {
                    if (line != "")
                    {
                        words.Add(line);
                    }
                }
            }
            // Does not set DictionaryLoaded or raise DataChanged.
            this.Load(words);
        }

        private object ensureDictionaryLoadedLockObject = new object();
        /// <summary>
        /// Double-checked so the override runs at most once across threads; if it throws,
        /// DictionaryLoaded stays false and the next call retries.
        /// </summary>
        protected void EnsureDictionaryLoaded()
        {
            if (this.DictionaryLoaded) return;

            lock (this.ensureDictionaryLoadedLockObject)
            {
                if (this.DictionaryLoaded) return;

                this.EnsureDictionaryLoadedOverride();

                this.DictionaryLoaded = true;
            }
        }

        protected virtual void EnsureDictionaryLoadedOverride()
        {
        }

        public event EventHandler DataChanged;

        protected virtual void OnDataChanged()
        {
            if (this.DataChanged != null)
            {
                this.DataChanged(this, EventArgs.Empty);
            }
        }
    }
}
