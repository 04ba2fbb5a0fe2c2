/*
 * Holds a language and the set of characters after which a line may break, and answers membership
 * through CharacterSatisfiesRule. Characters are kept in a HashSet, so duplicates collapse, and
 * both public views present them sorted by char value. The read-only list is built on first
 * request and cached until SetCharacters replaces the set.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using System.Windows.Markup;
using System.Collections.ObjectModel;

namespace Telerik.WinForms.Documents.Model
{
    public class LineBreakingRule
    {
        HashSet<char> characters;
        ReadOnlyCollection<char> readOnlyCharacters;

        public ReadOnlyCollection<char> Characters
        {
            get
            {
                if (this.readOnlyCharacters == null)
                {
                    this.readOnlyCharacters = new ReadOnlyCollection<char>(this.GetCharactersOrdered().ToList());
                }
                return this.readOnlyCharacters;
            }
        }

        public LineBreakingRuleLanguage Language { get; private set; }

        /// <summary>
        /// Gets and sets the characters to allow line breaking after.
        /// </summary>
        [Browsable(false)]
        [XamlSerializable("")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string CharactersString
        {
            get
            {
                // Neither duplicates nor input order survive: setting "cab" or "abcab" reads back
                // as "abc".
                return string.Join(string.Empty, this.GetCharactersOrdered());
            }
            set
            {
                // Null is treated as empty, which leaves a rule that matches no character.
                this.SetCharacters(value ?? string.Empty);
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [XamlSerializable]
        public LineBreakingRuleLanguage LanguageInfo
        {
            get
            {
                return this.Language;
            }
            set
            {
                this.Language = value;
            }
        }

        [EditorBrowsable(EditorBrowsableState.Never)]
        public LineBreakingRule()
        {
        }

        /// <summary>
        /// Copies the set rather than sharing it, and leaves the cached list null so it is rebuilt
        /// on demand.
        /// </summary>
        internal LineBreakingRule(LineBreakingRule rule)
        {
            this.Language = rule.Language;
            this.characters = new HashSet<char>(rule.characters);
        }

        public LineBreakingRule(LineBreakingRuleLanguage language, char[] characters)
        {
            this.SetCharacters(characters);
            this.Language = language;
        }

        internal bool CharacterSatisfiesRule(char c)
        {
            return this.characters.Contains(c);
        }

        IEnumerable<char> GetCharactersOrdered()
        {
            return this.characters.OrderBy(c => c);
        }

        /// <summary>
        /// Replacing the set must also drop the cached list; otherwise Characters would keep
        /// returning the old characters.
        /// </summary>
        private void SetCharacters(IEnumerable<char> charactersToSet)
        {
            this.characters = new HashSet<char>(charactersToSet);
            this.readOnlyCharacters = null;
        }
    }
}
