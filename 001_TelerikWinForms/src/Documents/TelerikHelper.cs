/*
 * Holds stateless helpers shared across the document code: hash combining, line-break normalizing,
 * dictionary building, trimming trailing items, splitting text, bounding transformed rectangles
 * and walking layout box trees. The class has no fields, so calls do not affect one another.
 * TrimEnd and ToDictionary read their whole input when called, while Split and LayoutBoxIterator
 * are lazy iterators that run only as the caller enumerates.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents
{
    /// <summary>
    /// Small helpers the document model, layout and format providers share.
    /// </summary>
    internal static class TelerikHelper
    {
        public static int GetCombinedHashCode(params object[] values)
        {
            int hash = 17;
            foreach (object value in values)
            {
                // Example with two values whose hashes are 5 and 7: 17*31+5 = 532, then 532*31+7 =
                // 16499. Null counts as 0, order changes the result, and in the default unchecked
                // context overflow wraps around.
                hash = hash * 31 + (value == null ? 0 : value.GetHashCode());
            }

            return hash;
        }

        /// <summary>
        /// Writes every line break ("\r\n", "\n" or "\r") as "\r\n".
        /// </summary>
        public static string CleanUpNewLines(string text)
        {
            if (string.IsNullOrEmpty(text))
            {
                return text;
            }

            // Order matters: each "\r\n" becomes "\n" first, so it is not doubled later. Example:
            // "a\r\nb\rc" gives "a\nb\rc", then "a\nb\nc", then "a\r\nb\r\nc".
            return text.Replace("\r\n", "\n").Replace('\r', '\n').Replace("\n", "\r\n");
        }

        public static bool IsNullOrWhiteSpace(string text)
        {
            return string.IsNullOrWhiteSpace(text);
        }

        public static Dictionary<TKey, TValue> ToDictionary<TKey, TValue>(IEnumerable<TKey> keys, Func<TKey, TValue> valueSelector)
        {
            Dictionary<TKey, TValue> result = new Dictionary<TKey, TValue>();
            foreach (TKey key in keys)
            {
                // The indexer overwrites, so a duplicate key keeps the value selected for its last
                // occurrence instead of throwing as Enumerable.ToDictionary does.
                result[key] = valueSelector(key);
            }

            return result;
        }

        /// <summary>
        /// The items without the trailing ones that match the predicate.
        /// </summary>
        public static IEnumerable<T> TrimEnd<T>(IEnumerable<T> items, Func<T, bool> predicate)
        {
            List<T> list = items.ToList();
            int count = list.Count;
            // Example: [1, 0, 0] with x == 0 lowers count from 3 to 1 and yields [1]; if every
            // item matches, the result is empty.
            while (count > 0 && predicate(list[count - 1]))
            {
                count--;
            }

            return list.Take(count);
        }

        /// <summary>
        /// The non-empty pieces of the text between the characters that match the predicate.
        /// </summary>
        public static IEnumerable<string> Split(string text, Func<char, bool> isSeparator)
        {
            StringBuilder current = new StringBuilder();
            // A null text yields nothing, and runs of separators give no empty pieces. Example:
            // "a,,b," split on ',' yields "a" and "b".
            foreach (char c in text ?? string.Empty)
            {
                if (isSeparator(c))
                {
                    if (current.Length > 0)
                    {
                        yield return current.ToString();
                        current.Clear();
                    }
                }
                else
                {
                    current.Append(c);
                }
            }

            if (current.Length > 0)
            {
                yield return current.ToString();
            }
        }

        /// <summary>
        /// The smallest axis-aligned rectangle holding the transformed rectangle.
        /// </summary>
        public static RectangleF GetBoundingRect(RectangleF rect, RadMatrix matrix)
        {
            PointF[] corners =
            {
                matrix.TransformPoint(new PointF(rect.Left, rect.Top)),
                matrix.TransformPoint(new PointF(rect.Right, rect.Top)),
                matrix.TransformPoint(new PointF(rect.Left, rect.Bottom)),
                matrix.TransformPoint(new PointF(rect.Right, rect.Bottom)),
            };
            float left = corners.Min(p => p.X), top = corners.Min(p => p.Y);
            return new RectangleF(left, top, corners.Max(p => p.X) - left, corners.Max(p => p.Y) - top);
        }

        /// <summary>
        /// The layout boxes of the given type under the box, depth first in document order.
        /// </summary>
        public static IEnumerable<T> LayoutBoxIterator<T>(LayoutBox root) where T : LayoutBox
        {
            // Uses an explicit stack instead of recursion. The root is never yielded, even if it
            // is a T, and boxes of other types are still descended into.
            Stack<LayoutBox> stack = new Stack<LayoutBox>();
            stack.Push(root);
            while (stack.Count > 0)
            {
                LayoutBox box = stack.Pop();
                T match = box as T;
                if (match != null && !object.ReferenceEquals(box, root))
                {
                    yield return match;
                }

                // Children are pushed in reverse so the first child is popped first. The cast
                // binds Reverse to Enumerable.Reverse, which leaves the box's child collection
                // unchanged.
                foreach (LayoutBox child in ((IEnumerable<LayoutBox>)box.ChildLayoutBoxes).Reverse())
                {
                    stack.Push(child);
                }
            }
        }
    }
}
