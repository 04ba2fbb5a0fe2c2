/*
 * Hands out increasing, process-wide property indices under a lock, so concurrent callers never
 * receive the same number.
 */
using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
    internal static class GlobalPropertyIndexGenerator
    {
        public static readonly int MaxPropertyCount = 100;

        private static readonly object lockObject = new object();

        private static int index = 0;

        public static int GetNext()
        {
            lock (lockObject)
            {
                index++;

                // The first call returns 1. The call that raises index to 100 throws, so 99 is the
                // highest index ever returned.
                if (MaxPropertyCount == index)
                {
                    throw new InvalidOperationException("MaxPropertyCount reached!");
                }

                return index;
            }
        }
    }
}
