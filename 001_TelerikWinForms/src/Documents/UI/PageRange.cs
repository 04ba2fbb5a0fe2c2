/*
 * An immutable value type for an inclusive page interval, equal when both ends match; it does not
 * check that the ends are in order.
 */
using System;
using System.Globalization;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>A range of pages to print, both ends included and numbered from 1.</summary>
    public struct PageRange : IEquatable<PageRange>
    {
        private readonly int pageFrom;
        private readonly int pageTo;

        /// <summary>
        /// Setting both ends to the same number gives a one-page range, so new PageRange(4)
        /// contains only page 4 and prints as "4".
        /// </summary>
        public PageRange(int page)
            : this(page, page)
        {
        }

        public PageRange(int pageFrom, int pageTo)
        {
            this.pageFrom = pageFrom;
            this.pageTo = pageTo;
        }

        public int PageFrom
        {
            get { return this.pageFrom; }
        }

        public int PageTo
        {
            get { return this.pageTo; }
        }

        /// <summary>Whether the (1-based) page number lies in the range.</summary>
        public bool Contains(int pageNumber)
        {
            // When pageFrom is greater than pageTo, no number passes both comparisons, so Contains
            // returns false for every page.
            return pageNumber >= this.pageFrom && pageNumber <= this.pageTo;
        }

        public bool Equals(PageRange other)
        {
            return this.pageFrom == other.pageFrom && this.pageTo == other.pageTo;
        }

        public override bool Equals(object obj)
        {
            return obj is PageRange && this.Equals((PageRange)obj);
        }

        public override int GetHashCode()
        {
            // Equal ranges give equal hash codes because both ends feed the hash, which keeps it
            // consistent with Equals.
            return (this.pageFrom * 397) ^ this.pageTo;
        }

        public override string ToString()
        {
            // The invariant culture keeps the digits free of locale formatting, so (2, 5) gives
            // "2-5" and (3, 3) gives "3".
            return this.pageFrom == this.pageTo
                ? this.pageFrom.ToString(CultureInfo.InvariantCulture)
                : this.pageFrom.ToString(CultureInfo.InvariantCulture) + "-" + this.pageTo.ToString(CultureInfo.InvariantCulture);
        }
    }
}
