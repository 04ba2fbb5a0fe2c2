/*
 * A small dictionary is built in memory, with both sound-alike keys of each word computed by the
 * same DoubleMetaphone encoder the tests query with. The tests check word lookups, suggestions for
 * a misspelling, and a custom word list's change events. A last theory pins the encoder's keys for
 * sample words. Suggestions work because a misspelt word can encode to the same key as a stored
 * word.
 */
using System.IO;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Proofing;
using Xunit;

namespace Telerik.WinControls.RichTextEditor.Tests
{
    /// <summary>
    /// The spell checking job: the editor loads a dictionary file ("word:key:alternate key" lines, as the en-GB
    /// resource of the HTML editor holds them), checks words against it and offers the words that sound like a
    /// misspelt one.
    /// </summary>
    public class SpellCheckingDictionaryTests
    {
        private static RadDictionary LoadDictionary(params string[] words)
        {
            DoubleMetaphone metaphone = new DoubleMetaphone();
            // Computing the keys with the encoder the tests also use guarantees that a lookup by
            // an encoded key meets the stored key.
            string content = string.Join("\r\n", words.Select(w => w + ":" + metaphone.Encode(w) + ":" + metaphone.Encode(w, true)));
            RadDictionary dictionary = new RadDictionary();
            using (MemoryStream stream = new MemoryStream(Encoding.UTF8.GetBytes(content + "\r\n\r\n")))
            {
                // The stream is disposed as soon as Load returns, so Load has to read it in full.
                dictionary.Load(stream);
            }

            return dictionary;
        }

        [Fact]
        public void LoadedDictionaryKnowsItsWordsAndSuggestsOnesThatSoundAlike()
        {
            RadDictionary dictionary = LoadDictionary("receive", "colour", "theatre", "neighbour");

            Assert.True(dictionary.ContainsWord("colour"));
            Assert.False(dictionary.ContainsWord("color-x"));
            // "recieve" encodes to the stored key of "receive", so looking up the misspelling's
            // key suggests the right word.
            string key = new DoubleMetaphone().Encode("recieve");
            Assert.Contains("receive", dictionary.GetWordsByMetaphoneKey(key));
            // The key stored for the word equals the encoder's primary key, which is what makes
            // the lookup above match.
            Assert.Equal(key, dictionary.GetMetaphoneKey("receive"));
        }

        [Fact]
        public void UnknownWordsGiveEmptyKeysAndNoSuggestions()
        {
            RadDictionary dictionary = LoadDictionary("receive");

            // An unknown word gives an empty key rather than null, and an unknown key gives an
            // empty collection rather than an exception.
            Assert.Equal(string.Empty, dictionary.GetMetaphoneKey("zzz"));
            Assert.Empty(dictionary.GetWordsByMetaphoneKey("QQQQ"));
        }

        [Fact]
        public void CustomDictionaryAddsAndRemovesWords()
        {
            RadNonPersistentCustomDictionary custom = new RadNonPersistentCustomDictionary();
            int changes = 0;
            custom.DataChanged += (s, e) => changes++;

            custom.AddWord("weldavan");
            // A duplicate add changes nothing and raises no DataChanged event, so the count stays
            // at 1 until the removal makes it 2.
            custom.AddWord("weldavan");
            Assert.True(custom.ContainsWord("weldavan"));
            Assert.Contains("weldavan", custom.GetWordsByMetaphoneKey(new DoubleMetaphone().Encode("weldavan")));
            Assert.Equal(1, changes);

            custom.RemoveWord("weldavan");
            Assert.False(custom.ContainsWord("weldavan"));
            Assert.Equal(2, changes);
        }

        /// <summary>
        /// Each row gives a word, its primary key and its alternate key. "Smith" gets two different
        /// keys; the other words get the same key for both.
        /// </summary>
        [Theory]
        [InlineData("Smith", "SM0", "XMT")]
        [InlineData("knight", "NT", "NT")]
        [InlineData("Jose", "HS", "HS")]
        [InlineData("caesar", "SSR", "SSR")]
        public void SoundAlikeKeysFollowTheDoubleMetaphoneRules(string word, string primary, string alternate)
        {
            DoubleMetaphone metaphone = new DoubleMetaphone();
            Assert.Equal(primary, metaphone.Encode(word));
            Assert.Equal(alternate, metaphone.Encode(word, true));
        }
    }
}
