/*
 * Caches reflection lookups used by the XAML format provider: a type's public properties sorted by
 * name, its content property, and a member's own custom attributes. The static constructor wires
 * each cache to one of the private evaluator methods. The nested dictionary calls that evaluator
 * the first time a key is asked for, stores the result, and returns the stored value for every
 * later request for that key.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Windows.Markup;

namespace Telerik.WinForms.Documents.FormatProviders.Xaml 
{
    class ReflectionCache
    {
        public static ThreadSafeDictionary<Type, PropertyInfo[]> PropertiesByType
        {
            get;
            private set;
        }

        public static ThreadSafeDictionary<Type, PropertyInfo> ContentPropertyByType
        {
            get;
            private set;
        }

        public static ThreadSafeDictionary<MemberInfo, object[]> CustomAttributesByMemberInfo
        {
            get;
            private set;
        }

        static ReflectionCache()
        {
            // These are built in the static constructor, so all three caches exist before any
            // member of the class is first used.
            PropertiesByType = new ThreadSafeDictionary<Type, PropertyInfo[]>(GetPropertiesByType);
            ContentPropertyByType = new ThreadSafeDictionary<Type, PropertyInfo>(GetContentPropertyByType);
            CustomAttributesByMemberInfo = new ThreadSafeDictionary<MemberInfo, object[]>(GetCustomAttributesByMemberInfo);
        }

        public class ThreadSafeDictionary<TKey, TValue>
        {
            /// <summary>
            /// Computes the value for a key on a cache miss; it is called at most once per key that
            /// completes successfully.
            /// </summary>
            private Func<TKey, TValue> lazyEvaluator;
            private Dictionary<TKey, TValue> dictionary;

            public ThreadSafeDictionary(Func<TKey, TValue> lazy)
            {
                this.lazyEvaluator = lazy;
                this.dictionary = new Dictionary<TKey, TValue>();
            }

            public TValue this[TKey key]
            {
                get
                {
                    TValue val;
                    // The lookup and the insert share one lock, so a read never overlaps an insert
                    // and two threads missing on the same key run the evaluator only once.
                    lock (this.dictionary)
                    {
                        if (this.dictionary.TryGetValue(key, out val))
                        {
                            return val;
                        }
                        // The evaluator runs while the lock is held. If it throws, nothing is
                        // stored, so the next request retries. A null result, such as a type with
                        // no content property, is stored and is not computed again.
                        return (this.dictionary[key] = this.lazyEvaluator(key));
                    }
                }
            }
        }

        private static PropertyInfo[] GetPropertiesByType(Type t)
        {
            var properties = t.GetProperties();
            // The sort uses string.CompareTo. Because the sorted array itself is cached, every
            // caller receives the same array instance.
            Array.Sort(properties, (p1, p2) => p1.Name.CompareTo(p2.Name));
            return properties;
        }

        private static PropertyInfo GetContentPropertyByType(Type t)
        {
            // Inherited attributes are included, and the last one returned is used. The result is
            // null when the type has none.
            var contentPropertyAttribute = t.GetCustomAttributes(typeof(ContentPropertyAttribute), true).Cast<ContentPropertyAttribute>().LastOrDefault<ContentPropertyAttribute>();
            if (contentPropertyAttribute == null)
            {
                return null;
            }
            // This returns null when no public property has the name the attribute gives.
            return t.GetProperty(contentPropertyAttribute.Name);
        }

        private static object[] GetCustomAttributesByMemberInfo(MemberInfo memberInfo)
        {
            // Passing false returns only attributes declared directly on the member, not inherited
            // ones.
            return memberInfo.GetCustomAttributes(false);
        }
    }
}
