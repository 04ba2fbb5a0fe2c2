/*
 * A Dictionary whose indexer returns null for a missing key instead of throwing, whether called
 * through this type or through IDictionary. The setter adds or replaces. Calls through a
 * Dictionary-typed reference still use the base indexer and throw.
 */
using System.Collections; 
using System.Collections.Generic;

namespace System.Collections
{
    internal class DictionaryHashtable<TKey, TValue>: Dictionary<TKey, TValue>, IDictionary<TKey, TValue>
        where TValue : class
    {
        public DictionaryHashtable()
        {
        }

        public DictionaryHashtable(IEqualityComparer<TKey> customComparer)
            : base(customComparer)
        {
        }

        public new TValue this[TKey key]
        {
            get
            {
                return ((IDictionary<TKey, TValue>)this)[key];
            }
            set
            {
                ((IDictionary<TKey, TValue>)this)[key] = value;
            }
        }

        TValue IDictionary<TKey, TValue>.this[TKey key]
        {
            get
            {
                // TValue is a class, so a miss gives null.
                TValue result = default(TValue);
                TryGetValue(key, out result);
                return result;
            }
            set
            {
                base[key] = value;
            }
        }
    }
}
