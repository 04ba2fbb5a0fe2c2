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
    }
}
