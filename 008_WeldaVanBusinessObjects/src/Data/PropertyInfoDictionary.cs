/*
 * Presents named PropertyInfo entries as a string-to-object dictionary whose values are read live:
 * each lookup finds the stored property, picks the logic provider registered under that property's
 * declaring type, and reads or writes the value on that provider. Adding accepts only PropertyInfo
 * values, while reading, enumerating and copying yield current property values, so what goes in
 * and what comes out differ in type.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using WeldaVan.BusinessObjects.Logic;

namespace WeldaVan.BusinessObjects.Data
{
    /// <remarks>
    /// Used to expose a `virtual` literal object for serialization to the client side of a remote request.
    /// For the most part this dictionary should be treated as e read-only dictionary, it's only setter is for covariance only.
    /// </remarks>
    internal class PropertyInfoDictionary : IDictionary<string, object>
    {
        public Dictionary<Type, LogicProvider> Providers { get; private set; }

        public object this[string key]
        {
            get
            {
                // Throws KeyNotFoundException if the key is unknown or no provider is registered
                // for the property's declaring type.
                return properties[key].GetValue(Providers[properties[key].DeclaringType]);
            }
            set
            {
                // Writes through to the provider's property; the stored PropertyInfo itself is
                // unchanged.
                properties[key].SetValue(Providers[properties[key].DeclaringType], value);
            }
        }

        public int Count { get { return properties.Count; } }

        public bool IsReadOnly { get { return false; } }

        public ICollection<string> Keys { get { return properties.Keys; } }

        /// <summary>
        /// A snapshot array: values are read at call time and not tracked afterward.
        /// </summary>
        public ICollection<object> Values { get { return Keys.Select(k => this[k]).ToArray(); } }

        private Dictionary<string, PropertyInfo> properties = new Dictionary<string, PropertyInfo>();

        public PropertyInfoDictionary(Dictionary<Type, LogicProvider> providers)
        {
            Providers = providers;
        }

        public void Add(KeyValuePair<string, object> item)
        {
            Add(item.Key, item.Value);
        }

        public void Add(string key, object value)
        {
            // Only PropertyInfo values become entries; anything else throws ArgumentException.
            if (value is PropertyInfo)
                Add(key, (PropertyInfo)value);
            else
                throw new ArgumentException("Must be of type PropertyInfo.", nameof(value));
        }

        public void Add(string key, PropertyInfo value)
        {
            // A duplicate key throws from the underlying Dictionary.
            properties.Add(key, value);
        }

        public void Clear()
        {
            properties.Clear();
        }

        public bool Contains(KeyValuePair<string, object> item)
        {
            // A PropertyInfo value is matched against the stored mapping; any other value is
            // compared with == on object, which is reference equality against the freshly read
            // property value.
            if (item.Value is PropertyInfo)
                return properties.Contains(new KeyValuePair<string, PropertyInfo>(item.Key, (PropertyInfo)item.Value));
            else
                return properties.Any(kvp => kvp.Key == item.Key && this[kvp.Key] == item.Value);
        }

        public bool ContainsKey(string key)
        {
            return properties.ContainsKey(key);
        }

        public void CopyTo(KeyValuePair<string, object>[] array, int arrayIndex)
        {
            // Builds a name-to-value snapshot and copies Count pairs into the array starting at
            // arrayIndex.
            Array.Copy(properties.ToDictionary(kvp => kvp.Key, kvp => this[kvp.Key]).ToArray(), 0, array, arrayIndex, Count);
        }

        public IEnumerator<KeyValuePair<string, object>> GetEnumerator()
        {
            return properties.Select(kvp => new KeyValuePair<string, object>(kvp.Key, this[kvp.Key])).GetEnumerator();
        }

        public bool Remove(KeyValuePair<string, object> item)
        {
            // Removes by key alone; the item's value is ignored.
            return properties.Remove(item.Key);
        }

        public bool Remove(string key)
        {
            return properties.Remove(key);
        }

        public bool TryGetValue(string key, out object value)
        {
            if (properties.ContainsKey(key))
            {
                value = this[key];
                return true;
            }
            value = null;
            return false;
        }

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
    }
}
