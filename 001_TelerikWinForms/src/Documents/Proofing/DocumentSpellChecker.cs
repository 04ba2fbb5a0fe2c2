using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.ComponentModel.Composition;
using System.Globalization;
using System.IO.IsolatedStorage;
using System.Linq;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.UI.Extensibility;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Provides basic spell checker functionality.
    /// </summary>
    public class DocumentSpellChecker : ISpellChecker
    {
        /// <summary>
        /// Candidates are kept only if their length is within this many characters of the word and
        /// their Sift3 distance is at most this value.
        /// </summary>
        public static readonly int EditDistanceScanLimit = 3;
        /// <summary>
        /// Each unit of edit distance counts twice in the ranking score, so distance outweighs the
        /// single-point boosts and penalties.
        /// </summary>
        public static readonly int EditDistanceCoefficient = 2;

        public static readonly int EndsDifferencePenalty = 1;
        public static readonly int MetaphoneEqualBoost = 2;
        public static readonly int EditDistanceOneBoost = 1;
        public static readonly int MaxNumberOfSuggestions = 16;
        public static readonly int EditDistanceLimit = 4;

        CultureInfo spellCheckingCulture;
        Dictionary<CultureInfo, Lazy<IWordDictionary>> dictionaries;
        Dictionary<CultureInfo, ICustomWordDictionary> customDictionaries;

        SpellCheckerSettings settings = new SpellCheckerSettings();

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentSpellChecker" /> class.
        /// </summary>
        public DocumentSpellChecker()
            : this(null)
        { 
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="DocumentSpellChecker" /> class.
        /// </summary>
        /// <param name="customDictionary">The custom dictionary.</param>
        public DocumentSpellChecker(ICustomWordDictionary customDictionary)
        {
            // This map is filled before AddDictionary runs below, because AddDictionary stores a
            // custom dictionary for its culture here.
            this.customDictionaries = new Dictionary<CultureInfo, ICustomWordDictionary>();

            if (customDictionary != null)
            {
                // The custom dictionary passed in is stored under the invariant culture, so
                // GetCustomDictionary falls back to it for any culture without its own entry.
                this.customDictionaries[CultureInfo.InvariantCulture] = customDictionary;

                customDictionary.DataChanged += this.dictionary_DataChanged;
            }


            // Adding en-US also replaces any en-US custom dictionary with an isolated storage one,
            // or an in-memory one if storage throws.
            this.AddDictionary(RadEn_USDictionary.Instance, new CultureInfo("en-US"));
        }

        EventHandler dataChanged;


        public event EventHandler DataChanged
        {
            add
            {
                EventHandler existing;
                EventHandler newValue;

                // The compare-and-swap loop retries until no other thread has changed the handler
                // between the read and the write, so concurrent subscriptions are not lost.
                do
                {
                    existing = this.dataChanged;
                    newValue = (EventHandler)Delegate.Combine(existing, value);
                }
                while (System.Threading.Interlocked.CompareExchange<EventHandler>(ref this.dataChanged, newValue, existing) != existing);

            }
            remove
            {
                EventHandler existing;
                EventHandler newValue;

                do
                {
                    existing = this.dataChanged;
                    newValue = (EventHandler)Delegate.Remove(existing, value);
                }
                while (System.Threading.Interlocked.CompareExchange<EventHandler>(ref this.dataChanged, newValue, existing) != existing);
            }
        }
        void OnDataChanged()
        {
            // The field is read twice, so a handler removed on another thread between the check
            // and the call can leave it null.
            if (this.dataChanged != null)
            {
                this.dataChanged(this, EventArgs.Empty);
            }
        }


        /// <summary>
        /// Gets or sets the dictionary list.
        /// </summary>
        /// <value>The dictionary list.</value>
        /// <remarks>This property is intended to be used by RadCompositionInitializer that will automatically discover and set the value of the property.</remarks>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [ImportMany(typeof(IWordDictionary))]
        public List<Lazy<IWordDictionary, IWordDictionaryMetadata>> DictionaryList { get; set; }

        /// <summary>
        /// Gets or sets the current spell checking culture.
        /// </summary>
        /// <value>The current spell checking culture.</value>
        public CultureInfo SpellCheckingCulture
        {
            get
            {
                return this.spellCheckingCulture;
            }
            set
            {
                if (this.spellCheckingCulture != value)
                {
                    this.spellCheckingCulture = value;

                    this.OnDataChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets the spell checker settings.
        /// </summary>
        /// <value>The settings.</value>
        public SpellCheckerSettings Settings
        {
            get
            {
                return this.settings;
            }
            set
            {
                this.settings = value;
            }
        }

        CultureInfo SpellCheckingCultureInternal
        {
            get
            {
                // A null culture means the current thread culture, so it can change from call to
                // call.
                if (this.spellCheckingCulture != null)
                {
                    return this.spellCheckingCulture;
                }
                else
                {
                    return CultureInfo.CurrentCulture;
                }
            }
        }

        /// <summary>
        /// Adds a dictionary to the DocumentSpellChecker.
        /// </summary>
        /// <param name="dictionary">The dictionary.</param>
        /// <param name="culture">The culture of the dictionary.</param>
        public void AddDictionary(IWordDictionary dictionary, CultureInfo culture)
        {
            this.AddDictionary(new Lazy<IWordDictionary>(() => dictionary), culture);
        }

        /// <summary>
        /// Adds a lazy dictionary to the DocumentSpellChecker.
        /// </summary>
        /// <param name="lazyDictionary">The lazy dictionary.</param>
        /// <param name="culture">The culture of the dictionary.</param>
        public void AddDictionary(Lazy<IWordDictionary> lazyDictionary, CultureInfo culture)
        {
            this.EnsureDictionariesAreLoaded();

            // Passing false raises DataChanged only once, at the end of AddDictionary.
            this.RemoveDictionary(culture, false);

            this.dictionaries[culture] = lazyDictionary;

            try
            {
                // This replaces any custom dictionary already stored for the culture, including
                // one set earlier through AddCustomDictionary.
                this.AddCustomDictionary(new RadIsolatedStorageCustomDictionary(this.GetCustomDictionaryName(culture)), culture);
            }
            catch (IsolatedStorageException)
            {
                // When isolated storage is unavailable, added words are kept only in memory and
                // are lost when the process ends.
                this.AddCustomDictionary(new RadNonPersistentCustomDictionary(), culture);
            }

            this.OnDataChanged();
        }   

        void dictionary_DataChanged(object sender, EventArgs e)
        {
            this.OnDataChanged();
        }

        bool RemoveDictionary(CultureInfo culture, bool raiseDataChanged)
        {
            this.EnsureDictionariesAreLoaded();

            Lazy<IWordDictionary> toBeRemoved;

            if (this.dictionaries.TryGetValue(culture, out toBeRemoved))
            {
                this.dictionaries.Remove(culture);

                if (raiseDataChanged)
                {
                    this.OnDataChanged();
                }

                return true;
            }

            return false;
        }

        /// <summary>
        /// Removes a dictionary from the DocumentSpellChecker.
        /// </summary>
        /// <param name="culture">The culture of the dictionary</param>
        public bool RemoveDictionary(CultureInfo culture)
        {
            return this.RemoveDictionary(culture, true);
        }

        /// <summary>
        /// Adds a custom dictionary to the DocumentSpellChecker.
        /// </summary>
        /// <param name="customDictionary">The custom dictionary.</param>
        /// <param name="culture">The culture of the dictionary.</param>
        public void AddCustomDictionary(ICustomWordDictionary customDictionary, CultureInfo culture)
        {
            this.customDictionaries[culture] = customDictionary;
            // The old dictionary under this culture is not unsubscribed, so its changes still
            // raise DataChanged.
            customDictionary.DataChanged += this.dictionary_DataChanged;

            this.OnDataChanged();
        }

        /// <summary>
        /// Removes a custom dictionary from the DocumentSpellChecker.
        /// </summary>
        /// <param name="customDictionary">The custom dictionary to remove.</param>
        /// <param name="culture">The culture of the dictionary to remove.</param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Obsolete]
        public bool RemoveCustomDictionary(ICustomWordDictionary customDictionary, CultureInfo culture)
        {
            return this.RemoveCustomDictionary(culture);
        }

        /// <summary>
        /// Removes a custom dictionary from the DocumentSpellChecker.
        /// </summary>
        /// <param name="culture">The culture of the dictionary to remove.</param>
        public bool RemoveCustomDictionary(CultureInfo culture)
        {
            ICustomWordDictionary toBeRemoved;
            if (this.customDictionaries.TryGetValue(culture, out toBeRemoved))
            {
                this.customDictionaries.Remove(culture);

                toBeRemoved.DataChanged -= this.dictionary_DataChanged;

                this.OnDataChanged();

                return true;
            }

            return false;
        }

        internal void EnsureDictionariesAreLoaded()
        {
            // Composition runs only once; a dictionary registered or removed in this class is not
            // undone by a later call.
            if (this.DictionaryList == null || this.dictionaries == null)
            {
                if (this.DictionaryList == null)
                {
                    // In the designer no composition runs, so only explicitly added dictionaries
                    // are present.
                    if (TelerikUtils.IsInDesignMode())
                    {
                        this.DictionaryList = new List<Lazy<IWordDictionary, IWordDictionaryMetadata>>();
                    }
                    else
                    {
                        RadCompositionInitializer.SatisfyImports(this);
                    }
                }

                this.dictionaries = new Dictionary<CultureInfo, Lazy<IWordDictionary>>();

                foreach (Lazy<IWordDictionary, IWordDictionaryMetadata> item in this.DictionaryList)
                {
                    // If two exports name the same culture, the later one wins.
                    this.dictionaries[new CultureInfo(item.Metadata.CultureName)] = item;
                }

                // If one isolated storage dictionary fails, the catch fills the remaining cultures
                // with in-memory dictionaries, keeping the entries already made.
                try
                {
                    foreach (Lazy<IWordDictionary, IWordDictionaryMetadata> item in this.DictionaryList)
                    {
                        if (!this.customDictionaries.ContainsKey(new CultureInfo(item.Metadata.CultureName)))
                        {
                            this.customDictionaries[new CultureInfo(item.Metadata.CultureName)] = new RadIsolatedStorageCustomDictionary(this.GetCustomDictionaryName(new CultureInfo(item.Metadata.CultureName)));
                        }
                    }
                }
                catch (IsolatedStorageException)
                {
                    foreach (Lazy<IWordDictionary, IWordDictionaryMetadata> item in this.DictionaryList)
                    {
                        if (!this.customDictionaries.ContainsKey(new CultureInfo(item.Metadata.CultureName)))
                        {
                            this.customDictionaries[new CultureInfo(item.Metadata.CultureName)] = new RadNonPersistentCustomDictionary();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Gets the dictionary for the current culture.
        /// </summary>
        public IWordDictionary GetDictionary()
        {
            return this.GetDictionary(this.SpellCheckingCultureInternal);
        }

        /// <summary>
        /// Gets the dictionary for the specified culture.
        /// </summary>
        public IWordDictionary GetDictionary(CultureInfo culture)
        {
            this.EnsureDictionariesAreLoaded();

            Lazy<IWordDictionary> lazyDictionary;
            if (this.dictionaries.TryGetValue(culture, out lazyDictionary))
            {
                return lazyDictionary.Value;
            }

            // Falls back to a dictionary registered for the invariant culture, then to null.
            if (this.dictionaries.TryGetValue(CultureInfo.InvariantCulture, out lazyDictionary))
            {
                return lazyDictionary.Value;
            }

            return null;
        }

        /// <summary>
        /// Gets the custom dictionary for the current culture.
        /// </summary>
        public ICustomWordDictionary GetCustomDictionary()
        {
            return this.GetCustomDictionary(this.SpellCheckingCultureInternal);
        }

        /// <summary>
        /// Gets the custom dictionary for the specified culture.
        /// </summary>
        public ICustomWordDictionary GetCustomDictionary(CultureInfo culture)
        {
            ICustomWordDictionary customDictionary;
            if (this.customDictionaries.TryGetValue(culture, out customDictionary))
            {
                return customDictionary;
            }

            if (this.customDictionaries.TryGetValue(CultureInfo.InvariantCulture, out customDictionary))
            {
                return customDictionary;
            }

            return null;
        }

        /// <summary>
        /// Checks word spelling.
        /// </summary>
        /// <param name="word">The text of the word being checked.</param>
        /// <returns><c>True</c> if the word is valid.</returns>
        public bool CheckWordIsCorrect(string word)
        {
            return this.CheckWordIsCorrect(word, this.SpellCheckingCultureInternal);
        }

        /// <summary>
        /// Checks word spelling for the specified culture.
        /// </summary>
        /// <param name="word">The text of the word being checked.</param>
        /// <param name="culture">The culture that is used for spell checking.</param>
        /// <returns><c>True</c> if the word is valid.</returns>
        public bool CheckWordIsCorrect(string word, CultureInfo culture)
        {
            IWordDictionary wordDictionary = this.GetDictionary(culture);

            // The word is tried lower-cased first, then as written, so "Paris" is found whether
            // stored as "paris" or "Paris".
            string lowerCaseWord = word.ToLower();

            if (wordDictionary != null)
            {
                if (wordDictionary.ContainsWord(lowerCaseWord))
                {
                    return true;
                }

                if (lowerCaseWord != word && wordDictionary.ContainsWord(word))
                {
                    return true;
                }
            }

            ICustomWordDictionary customDictionary = this.GetCustomDictionary(culture);
            if (customDictionary != null)
            {
                if (customDictionary.ContainsWord(lowerCaseWord))
                {
                    return true;
                }

                if (lowerCaseWord != word && customDictionary.ContainsWord(word))
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Determines whether words can be added to the current custom dictionary.
        /// </summary>
        /// <returns>
        ///     <c>true</c> if words can be added to the current custom dictionary; otherwise, <c>false</c>.
        /// </returns>
        public bool CanAddWord()
        {
            return this.CanAddWord(this.SpellCheckingCultureInternal);
        }

        /// <summary>
        /// Determines whether words can be added to the custom dictionary of the specified culture.
        /// </summary>
        /// <param name="culture">The culture of the custom dictionary.</param>
        /// <returns>
        ///     <c>true</c> if this instance can add word the specified culture; otherwise, <c>false</c>.
        /// </returns>
        public bool CanAddWord(CultureInfo culture)
        {
            return this.GetCustomDictionary(culture) != null;
        }

        /// <summary>
        /// Adds the word to the current custom dictionary.
        /// </summary>
        /// <param name="word">The word.</param>
        public void AddWord(string word)
        {
            this.AddWord(word, this.SpellCheckingCultureInternal);
        }

        /// <summary>
        /// Adds the word to the custom dictionary of the specified culture.
        /// </summary>
        /// <param name="word">The word.</param>
        /// <param name="culture">The culture of the custom dictionary.</param>
        public void AddWord(string word, CultureInfo culture)
        {
            ICustomWordDictionary customWordDictionary = this.GetCustomDictionary(culture);

            if (customWordDictionary == null)
            {
                throw new InvalidOperationException("CustomDictionary must not be null in order to add words");
            }

            customWordDictionary.AddWord(word);
        }

        /// <summary>
        /// Removes the word from the current custom dictionary.
        /// </summary>
        /// <param name="word">The word.</param>
        public void RemoveWord(string word)
        {
            this.RemoveWord(word, this.SpellCheckingCultureInternal);
        }

        /// <summary>
        /// Removes the word from the custom dictionary of the specified culture.
        /// </summary>
        /// <param name="word">The word.</param>
        /// <param name="culture">The culture of the custom dictionary.</param>
        public void RemoveWord(string word, CultureInfo culture)
        {
            ICustomWordDictionary customWordDictionary = this.GetCustomDictionary(culture);

            if (customWordDictionary == null)
            {
                throw new InvalidOperationException("CustomDictionary must not be null in order to remove words");
            }

            customWordDictionary.RemoveWord(word);
        }

        /// <summary>
        /// Generates word suggestions for a given mispelled word.
        /// </summary>
        /// <param name="word">The mispelled word.</param>
        /// <returns>A collection of words that are possible resolutions of the mispelled word.</returns>
        public ICollection<string> GetSuggestions(string word)
        {
            return this.GetSuggestions(word, this.SpellCheckingCultureInternal);
        }

        /// <summary>
        /// Generates word suggestions for a given mispelled word.
        /// </summary>
        /// <param name="word">The mispelled word.</param>
        /// <param name="culture">The culture to be used.</param>
        /// <returns>A collection of words that are possible resolutions of the mispelled word.</returns>
        public ICollection<string> GetSuggestions(string word, CultureInfo culture)
        {
            if (string.IsNullOrEmpty(word))
            {
                return new string[] { };
            }

            string properWord = word.ToLower();
            // The first and last characters are compared with each candidate to apply
            // EndsDifferencePenalty.
            char wordFirst = properWord[0];
            char wordLast = properWord[word.Length - 1];
            string wordMetaphone = new DoubleMetaphone().Encode(properWord);

            IWordDictionary dictionary = this.GetDictionary(culture);
            ICustomWordDictionary customDictionary = this.GetCustomDictionary(culture);

            Dictionary<string, int> suggestions = new Dictionary<string, int>();

            if (dictionary != null)
            {
                GetSuggestionsForDictionary(dictionary, suggestions, properWord);
            }

            if (customDictionary != null)
            {
                GetSuggestionsForDictionary(customDictionary, suggestions, properWord);
            }

            // Lower scores rank first. Score = distance × 2, minus 1 if distance is 1, minus 2 if
            // the metaphone matches, plus 1 for each differing end. For example, distance 1 with
            // matching metaphone and ends gives 2 − 1 − 2 = −1; distance 2 with both ends
            // different gives 4 + 2 = 6.
            Func<string, string, int> sortComparer =
                (w1, w2) =>
                {
                    int w1EditDistance = suggestions[w1];
                    int w2EditDistance = suggestions[w2];

                    int w1Difference = w1EditDistance * EditDistanceCoefficient;
                    if (w1EditDistance == 1)
                    {
                        w1Difference -= EditDistanceOneBoost;
                    }

                    if (dictionary != null && dictionary.GetMetaphoneKey(w1) == wordMetaphone)
                    {
                        w1Difference -= MetaphoneEqualBoost;
                    }

                    // Split suggestions such as "a lot" are scored here too, with the space
                    // counting as part of the word.
                    w1Difference += (w1[0] == wordFirst ? 0 : EndsDifferencePenalty);
                    w1Difference += (w1[w1.Length - 1] == wordLast ? 0 : EndsDifferencePenalty);

                    int w2Difference = w2EditDistance * EditDistanceCoefficient;
                    if (w2EditDistance == 1)
                    {
                        w2Difference -= EditDistanceOneBoost;
                    }

                    if (dictionary != null && dictionary.GetMetaphoneKey(w2) == wordMetaphone)
                    {
                        w2Difference -= MetaphoneEqualBoost;
                    }

                    w2Difference += (w2[0] == wordFirst ? 0 : EndsDifferencePenalty);
                    w2Difference += (w2[w2.Length - 1] == wordLast ? 0 : EndsDifferencePenalty);

                    return w1Difference - w2Difference;
                };

            string[] suggestionList = suggestions.Select(s => s.Key).ToArray();

            Array.Sort(suggestionList, new System.Comparison<string>(sortComparer));

            // Only the best 16 are kept, and then those at distance 4 or more are dropped, so
            // fewer than 16 can be returned.
            suggestionList = suggestionList
                .Take(MaxNumberOfSuggestions)
                .Where(s => EditDistance.DamerauLevenshtein(s, properWord) < EditDistanceLimit)
                .ToArray();

            // An all-caps word gets all-caps suggestions, and a word with a capital first letter
            // gets capitalised suggestions. For a single capital letter such as "I", the all-caps
            // branch is taken.
            if (word == word.ToUpper())
            {
                for (int i = 0; i < suggestionList.Length; i++)
                {
                    suggestionList[i] = suggestionList[i].ToUpper();
                }
            }
            else
                if (char.IsUpper(word[0]))
                {
                    for (int i = 0; i < suggestionList.Length; i++)
                    {
                        suggestionList[i] = char.ToUpper(suggestionList[i][0]) + suggestionList[i].Substring(1);
                    }
                }

            return suggestionList;
        }

        static void GetSuggestionsForDictionary(IWordDictionary dictionary, Dictionary<string, int> suggestions, string word)
        {
            Action<string> addWord = (suggestion) =>
            {
                if (!suggestions.ContainsKey(suggestion))
                {
                    // The first distance stored for a suggestion is kept; later dictionaries add
                    // only new words.
                    suggestions[suggestion] = EditDistance.DamerauLevenshtein(suggestion, word);
                }
            };

            // Each split into two dictionary words is offered as a two-word suggestion, for
            // example "alot" becomes "a lot".
            for (int i = 1; i < word.Length; i++)
            {
                string part1 = word.Substring(0, i);
                string part2 = word.Substring(i);

                if (dictionary.ContainsWord(part1) && dictionary.ContainsWord(part2))
                {
                    addWord(part1 + " " + part2);
                }
            }

            // For a 5-letter word, lengths 2 to 8 are scanned. The lower limit can be zero or
            // negative for short words, which admits every shorter word.
            int lowerLimit = word.Length - EditDistanceScanLimit;
            int upperLimit = word.Length + EditDistanceScanLimit;
            foreach (string dictionaryWord in dictionary.Words)
            {
                if (dictionaryWord.Length >= lowerLimit && dictionaryWord.Length <= upperLimit)
                {
                    int sift3Distance = EditDistance.Sift3(word, dictionaryWord, 5);
                    if (sift3Distance <= EditDistanceScanLimit)
                    {
                        addWord(dictionaryWord);
                    }
                }
            }

            string wordMetaphone = new DoubleMetaphone().Encode(word);

            foreach (string matchingWord in dictionary.GetWordsByMetaphoneKey(wordMetaphone))
            {
                addWord(matchingWord);
            }
        }

        string GetCustomDictionaryName(CultureInfo culture)
        {
            // For the invariant culture, Name is empty and the plain file name is used, which also
            // matches DefaultDictionaryName.
            if (culture.Name != string.Empty)
            {
                // The CultureInfo here gives its name, for example "CustomDictionary_en-US.txt".
                return "CustomDictionary_" + culture + ".txt";
            }
            else
            {
                return "CustomDictionary.txt";
            }
        }
    }
}
