using System.Collections.Generic;
using System.Linq;

namespace System.Collections.Generic
{
    /// <summary>
    /// Casts a sequence to a base type; the constraint requires that TFrom derives from or
    /// implements TTo.
    /// </summary>
    public static class ExtensionMethods
    {
        public static IEnumerable<TTo> CastCovariant<TFrom, TTo>(this IEnumerable<TFrom> elements)
            where TFrom : class, TTo
        {
            return elements.Cast<TTo>();
        }

        /// <summary>
        /// Casts a sequence to TTo when only the target type is named at the call.
        /// </summary>
        public static IEnumerable<TTo> CastCovariant<TTo>(this IEnumerable elements)
        {
            return elements.Cast<TTo>();
        }

        /// <summary>
        /// The top of the stack, or the default value when the stack is empty.
        /// </summary>
        public static T ProbePeek<T>(this Stack<T> stack)
        {
            return stack.Count > 0 ? stack.Peek() : default(T);
        }

        /// <summary>
        /// Removes and returns the top of the stack, or the default value when the stack is empty.
        /// </summary>
        public static T ProbePop<T>(this Stack<T> stack)
        {
            return stack.Count > 0 ? stack.Pop() : default(T);
        }

        /// <summary>
        /// Removes and returns the first item of the queue, or the default value when the queue is empty.
        /// </summary>
        public static T ProbeDequeue<T>(this Queue<T> queue)
        {
            return queue.Count > 0 ? queue.Dequeue() : default(T);
        }

        /// <summary>
        /// The value stored under the key, or the default value when there is none.
        /// </summary>
        public static TValue GetValueOrNull<TKey, TValue>(this IDictionary<TKey, TValue> dictionary, TKey key)
        {
            TValue value;
            return dictionary.TryGetValue(key, out value) ? value : default(TValue);
        }
    }
}
