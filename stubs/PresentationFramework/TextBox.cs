// Stands in for WPF's System.Windows.Controls.TextBox (PresentationFramework.dll) as far as its spell checking goes:
// the text, where the misspelt words are, their suggestions, correcting one and ignoring a word everywhere. The words
// are checked against the Hunspell dictionary of the current culture in /usr/share/hunspell (else en_GB, en_US).
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Documents;
using WeCantSpell.Hunspell;

namespace System.Windows.Controls
{
    public class TextBox
    {
        private static readonly Regex Words = new Regex(@"[\p{L}]+(?:'[\p{L}]+)*");
        private static WordList _dictionary;
        private readonly HashSet<string> _ignored = new HashSet<string>(StringComparer.Ordinal);

        public string Text { get; set; } = "";

        public bool AcceptsReturn { get; set; }

        internal static WordList Dictionary
        {
            get
            {
                if (_dictionary == null)
                {
                    string file = new[] { CultureInfo.CurrentCulture.Name.Replace('-', '_'), "en_GB", "en_US" }
                        .Select(name => Path.Combine("/usr/share/hunspell", name + ".dic"))
                        .FirstOrDefault(File.Exists);
                    if (file == null) throw new FileNotFoundException("No Hunspell dictionary in /usr/share/hunspell.");
                    _dictionary = WordList.CreateFromFiles(file);
                }
                return _dictionary;
            }
        }

        private IEnumerable<Match> Errors() =>
            Words.Matches(Text ?? "").Cast<Match>().Where(m => !_ignored.Contains(m.Value) && !Dictionary.Check(m.Value));

        /// <summary>The start of the next misspelt word from charIndex in the direction (the one holding charIndex
        /// counts when looking forward); -1 when there is none.</summary>
        public int GetNextSpellingErrorCharacterIndex(int charIndex, LogicalDirection direction)
        {
            var errors = Errors().ToList();
            var found = direction == LogicalDirection.Forward
                ? errors.FirstOrDefault(m => m.Index + m.Length > charIndex)
                : errors.LastOrDefault(m => m.Index < charIndex);
            return found == null ? -1 : found.Index;
        }

        public int GetSpellingErrorLength(int charIndex)
        {
            var error = ErrorAt(charIndex);
            return error == null ? 0 : error.Length;
        }

        public SpellingError GetSpellingError(int charIndex)
        {
            var error = ErrorAt(charIndex);
            return error == null ? null : new SpellingError(this, error.Index, error.Value);
        }

        private Match ErrorAt(int charIndex) => Errors().FirstOrDefault(m => m.Index <= charIndex && charIndex < m.Index + m.Length);

        internal void Replace(int start, string word, string replacement)
        {
            if (start + word.Length <= Text.Length && Text.Substring(start, word.Length) == word)
                Text = Text.Substring(0, start) + replacement + Text.Substring(start + word.Length);
        }

        internal void Ignore(string word) => _ignored.Add(word);
    }

    /// <summary>A misspelt word of a TextBox: its suggestions, and correcting or ignoring it.</summary>
    public class SpellingError
    {
        private readonly TextBox _owner;
        private readonly int _start;
        private readonly string _word;

        internal SpellingError(TextBox owner, int start, string word)
        {
            _owner = owner;
            _start = start;
            _word = word;
        }

        public IEnumerable<string> Suggestions => TextBox.Dictionary.Suggest(_word).ToList();

        public void Correct(string correctedText) => _owner.Replace(_start, _word, correctedText);

        public void IgnoreAll() => _owner.Ignore(_word);
    }
}

namespace System.Windows.Documents
{
    public enum LogicalDirection
    {
        Backward = 0,
        Forward = 1
    }
}
