using System;
using System.Collections.Generic;
using System.Globalization;

namespace Telerik.WinForms.Documents.Proofing
{
    /// <summary>
    /// Represents a spell checker backed by <see cref="IWordDictionary"/>, custom word dictionaries and ignored words dictionary.
    /// </summary>
    public interface ISpellChecker
    {
        /// <summary>
        /// Gets or sets the culture used for the default dictionary of the <see cref="RadDocument"/>.
        /// </summary>
        /// <value>The spell checking culture.</value>
        CultureInfo SpellCheckingCulture { get; set; }

        /// <summary>
        /// Gets the settings of the <see cref="RadSpellChecker"/>.
        /// </summary>
        /// <value>The settings of the <see cref="RadSpellChecker"/>.</value>
        SpellCheckerSettings Settings { get; set; }

        /// <summary>
        /// Gets a value indicating whether the spell checking of the specified word
        /// will consider the word correct or not.
        /// </summary>
        bool CheckWordIsCorrect(string word);

        /// <summary>
        /// Checks the word against the dictionary for this culture instead of SpellCheckingCulture.
        /// </summary>
        bool CheckWordIsCorrect(string word, CultureInfo culture);

        /// <summary>
        /// Gets the suggestions for the specified word.
        /// </summary>
        ICollection<string> GetSuggestions(string word);
        /// <summary>
        /// Suggestions from the dictionary for the given culture.
        /// </summary>
        ICollection<string> GetSuggestions(string word, CultureInfo culture);

        /// <summary>
        /// Gets a value indicating whether along with the existing data sources there is another one
        /// that can be used to add words without specifying dictionary.
        /// </summary>
        bool CanAddWord();

        /// <summary>
        /// Gets a value indicating whether along with the existing data sources there is another one
        /// that can be used to add words without specifying dictionary.
        /// </summary>
        bool CanAddWord(CultureInfo culture);

        /// <summary>
        /// Adds the word to the custom dictionary; check CanAddWord first.
        /// </summary>
        void AddWord(string word);
        void AddWord(string word, CultureInfo culture);

        /// <summary>
        /// Removes the word from the custom dictionary of the current or given culture.
        /// </summary>
        void RemoveWord(string word);
        void RemoveWord(string word, CultureInfo culture);

        /// <summary>
        /// Occurs when the dictionaries used by the spell checker are being changed.
        /// </summary>
        /// <remarks>
        /// This event is fired when <see cref="ICustomWordDictionary"/> data is changed, other types of dictionaries are immutable and do not raise this event.
        /// It is also raised if <see cref="Settings"/> are changed.
        /// </remarks>
        event EventHandler DataChanged;

        /// <summary>
        /// The overloads without a culture use SpellCheckingCulture.
        /// </summary>
        IWordDictionary GetDictionary();
        IWordDictionary GetDictionary(CultureInfo culture);
        /// <summary>
        /// Returns the editable dictionary for the culture, where added words are stored.
        /// </summary>
        ICustomWordDictionary GetCustomDictionary();
        ICustomWordDictionary GetCustomDictionary(CultureInfo culture);
    }
}
