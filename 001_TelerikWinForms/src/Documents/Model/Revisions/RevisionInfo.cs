namespace Telerik.WinForms.Documents.Model.Revisions
{
    using System;
    using System.ComponentModel;
    using Telerik.WinForms.Documents.Utils;

    /// <summary>
    ///     Represents revision tracking information. Instances of this class are applied to <see cref="DocumentElement" />s
    ///     to mark that this element has been changed.
    /// </summary>
    public class RevisionInfo
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="RevisionInfo" /> class.
        /// </summary>
        public RevisionInfo()
        {
            this.Author = "Anonymous";
            DateTime now = DateTime.Now;
            // Seconds and smaller units are dropped. For example, 14:37:52.8 becomes 14:37:00, so
            // revisions made within the same minute by one author compare equal and may merge.
            this.Date = new DateTime(now.Year, now.Month, now.Day, now.Hour, now.Minute, 0);
        }

        /// <summary>
        ///     Gets or sets the date and time of the revision.
        /// </summary>
        [XamlSerializable]
        [TypeConverter(typeof(UniversalDateTimeConverter))]
        public DateTime Date { get; set; }

        /// <summary>
        ///     Gets or sets the revision author name.
        /// </summary>
        [XamlSerializable]
        public string Author { get; set; }

        /// <summary>
        ///     Gets or sets the user defined revision information.
        /// </summary>
        [XamlSerializable]
        public string Tag { get; set; }

        /// <summary>
        /// This is for testing merging of revisions that are sibilings
        /// </summary>
        [Obsolete("This property should only be used in tests")]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        internal static bool DisableMerging { get; set; }

        /// <summary>
        ///     Determines whether the specified instances are considered equal.
        /// </summary>
        /// <param name="left">The first object to compare.</param>
        /// <param name="right">The second object to compare. </param>
        /// <returns>true if the objects are considered equal; false otherwise. </returns>
        public static bool operator ==(RevisionInfo left, RevisionInfo right)
        {
            // The same reference, including both null, counts as equal.
            if (object.ReferenceEquals(left, right))
            {
                return true;
            }

            // The casts to object avoid calling this operator again and recursing.
            if ((object)left == null || (object)right == null)
            {
                return false;
            }

            if ((object)left != null || (object)left != null)
            {
                // Equality is delegated to Equals, which compares only Date and Author.
                return left.Equals(right);
            }
            return true;
        }

        /// <summary>
        ///     Determines whether the specified instances are considered unequal.
        /// </summary>
        /// <param name="left">The first object to compare.</param>
        /// <param name="right">The second object to compare. </param>
        /// <returns>true if the objects are considered unequal; false otherwise. </returns>
        public static bool operator !=(RevisionInfo left, RevisionInfo right)
        {
            return !(left == right);
        }

        /// <summary>
        ///     Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj">The object to compare with the current object. </param>
        /// <returns>true if the specified object  is equal to the current object; otherwise, false.</returns>
        public override bool Equals(object obj)
        {
            RevisionInfo other = obj as RevisionInfo;

            if (other == null)
            {
                return false;
            }

            // Tag is not part of equality. Two infos that differ only in Tag are equal.
            if (this.Date == other.Date)
            {
                return this.Author == other.Author;
            }

            return false;
        }

        /// <summary>
        ///     Generates the hash code representing the supplied value.
        /// </summary>
        /// <returns>The hash code for the supplied value</returns>
        public override int GetHashCode()
        {
            DateTime now = this.Date;
            // The hash uses only Date and Author, which matches Equals.
            return now.GetHashCode() ^ this.Author.GetHashCode();
        }

        /// <summary>
        /// Determines whether <paramref name="info1"/> should be merged with <paramref name="info2"/>.
        /// More preciesly, determines whether ranges with <paramref name="info1"/> and <paramref name="info2"/> should
        /// be merged.
        /// </summary>
        /// <param name="info1">The revision info of the first range.</param>
        /// <param name="info2">The revision info of the second range.</param>
        /// <returns>True if the ranges should be merged; false otherwise.</returns>
        public static bool ShouldMerge(RevisionInfo info1, RevisionInfo info2)
        {
            // This switch exists only for tests. When it is set, adjacent ranges are never merged.
            if (DisableMerging) { return false; }

            // Ranges merge when they share author and minute-truncated date.
            bool shouldMerge = info1 == info2;
            return shouldMerge;
        }

        /// <summary>
        /// Creates a new deep copy instances.
        /// </summary>
        /// <returns>The new new deep of the current instance.</returns>
        public RevisionInfo CreateDeepCopy()
        {
            // The new instance first receives the current time and the default author, then both
            // are overwritten from this instance.
            RevisionInfo result = new RevisionInfo();
            result.Author = this.Author;
            result.Date = this.Date;
            return result;
        }
    }
}
