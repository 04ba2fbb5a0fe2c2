using System.ComponentModel.DataAnnotations;

namespace WeldaVan.BusinessObjects.Data
{
    /// <summary>
    /// An Ancestor is used to return searchable results into the common WeldaVan search interface.
    /// All data types that are to be searchable will return an Ancestor instance, in addition to their actual data type.
    /// Only a single Ancestor instance is returned for each actual result.
    /// </summary>
    public class Ancestor
    {
        /// <summary>
        /// The type of the ancestor object.
        /// </summary>
        [Key]
        public string ObjectType { get; set; }

        /// <summary>
        /// The unique identifier of the ancestor object.
        /// </summary>
        [Key]
        public string ObjectId { get; set; }

        /// <summary>
        /// The SYSTEM.SYSTEMID that corresponds to the ancestor object.
        /// </summary>
        public string OperatingCompany { get; set; }

        /// <summary>
        /// The primary sorting key. Results will always be sorted on this first.
        /// </summary>
        public double Sequence { get; set; }

        /// <summary>
        /// The primary searchable field in the search record.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// The primary displayable field in the search record.
        /// </summary>
        public string Description { get; set; }

        /// <summary>
        /// A secondary searchable field used, if set.
        /// </summary>
        public string Title2 { get; set; }

        /// <summary>
        /// A secondary displayable field in the search record, if set.
        /// </summary>
        public string Description2 { get; set; }

        /// <summary>
        /// A tertiary searchable field used, if set.
        /// </summary>
        public string Title3 { get; set; }

        /// <summary>
        /// A tertiary displayable field in the search record, if set.
        /// </summary>
        public string Description3 { get; set; }

        /// <summary>
        /// A quaternary searchable field used, if set.
        /// </summary>
        public string Title4 { get; set; }

        /// <summary>
        /// A quaternary displayable field in the search record, if set.
        /// </summary>
        public string Description4 { get; set; }

        /// <summary>
        /// An icon ID used for display purposes.
        /// </summary>
        public string Icon { get; set; }
    }
}
