using System;
using System.Collections;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.FormatProviders.Html
{
    /// <summary>
    /// A class which allows using dictionary, which will do ToLower conversion for its keys.
    /// This is done in order to provide situation when the incoming data is not pure lower case.
    /// </summary>
    public class LowerCaseDictionary<T> : IDictionary<string, T>
    {
        #region Fields

        /// <summary>
        /// Holds every key in lower-case invariant form; only Add, the indexer setter and the
        /// explicit pair Add lower-case before storing.
        /// </summary>
        Dictionary<string, T> dictionary;

        #endregion

        #region Constructors
        public LowerCaseDictionary()
        {
            this.dictionary = new Dictionary<string, T>();
        }
        #endregion

        #region IDictionary<string,T> Members

        public void Add(string key, T value)
        {
            // Lower-cases with the invariant culture so keys do not depend on the current culture;
            // a null key throws here, and adding "Color" after "color" throws as a duplicate.
            this.dictionary.Add(key.ToLowerInvariant(), value);
        }

        public bool ContainsKey(string key)
        {
            // Lower-cases the key like Add, so ContainsKey("Color") is true after Add("Color", v).
            return this.dictionary.ContainsKey(key.ToLowerInvariant());
        }

        public ICollection<string> Keys
        {
            get
            {
                return this.dictionary.Keys;
            }
        }

        public bool Remove(string key)
        {
            // Lower-cases the key before removing, so a mixed-case key finds its stored entry.
            return this.dictionary.Remove(key.ToLowerInvariant());
        }

        public bool TryGetValue(string key, out T value)
        {
            // Lower-cases the key before looking it up, like ContainsKey.
            return this.dictionary.TryGetValue(key.ToLowerInvariant(), out value);
        }

        public ICollection<T> Values
        {
            get
            {
                return this.dictionary.Values;
            }
        }

        public T this[string key]
        {
            get
            {
                // Lower-cases the key before reading, so a mixed-case key finds the entry stored
                // under its lower-case form.
                return this.dictionary[key.ToLowerInvariant()];
            }
            set
            {
                // Lower-cases before storing, so setting "Color" overwrites an entry stored as
                // "color".
                this.dictionary[key.ToLowerInvariant()] = value;
            }
        }

        #endregion

        #region ICollection<KeyValuePair<string,T>> Members

        void ICollection<KeyValuePair<string, T>>.Add(KeyValuePair<string, T> item)
        {
            // Lower-cases the pair's key so this path stores keys the same way as Add.
            KeyValuePair<string, T> pair = new KeyValuePair<string, T>(item.Key.ToLowerInvariant(), item.Value);
            ((ICollection<KeyValuePair<string, T>>)this.dictionary).Add(pair);
        }

        public void Clear()
        {
            this.dictionary.Clear();
        }

        bool ICollection<KeyValuePair<string, T>>.Contains(KeyValuePair<string, T> item)
        {
            // Lower-cases the pair's key like Add, then compares key and value.
            return ((ICollection<KeyValuePair<string, T>>)this.dictionary).Contains(new KeyValuePair<string, T>(item.Key.ToLowerInvariant(), item.Value));
        }

        public void CopyTo(KeyValuePair<string, T>[] array, int arrayIndex)
        {
            ((ICollection<KeyValuePair<string, T>>)this.dictionary).CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get 
            {
                return this.dictionary.Count;
            }
        }

        bool ICollection<KeyValuePair<string, T>>.IsReadOnly
        {
            get 
            {
                return ((ICollection<KeyValuePair<string, T>>)this.dictionary).IsReadOnly;
            }
        }

        bool ICollection<KeyValuePair<string, T>>.Remove(KeyValuePair<string, T> item)
        {
            // Lower-cases the pair's key like Add, then removes the pair only when its value
            // matches too.
            return ((ICollection<KeyValuePair<string, T>>)this.dictionary).Remove(new KeyValuePair<string, T>(item.Key.ToLowerInvariant(), item.Value));
        }

        #endregion

        #region IEnumerable<KeyValuePair<string,T>> Members

        IEnumerator<KeyValuePair<string, T>> IEnumerable<KeyValuePair<string, T>>.GetEnumerator()
        {
            return ((IEnumerable<KeyValuePair<string, T>>)this.dictionary).GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.dictionary.GetEnumerator();
        }

        #endregion
    }
}
