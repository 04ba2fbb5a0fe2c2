using System.Linq;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Stored as short; members start at 1, so the default value 0 matches no source.
    /// </summary>
    public enum RadValueSource
        : short
    {
        /// <summary>
        /// The value was set locally with SetLocalValue, without the hint of a style
        /// trigger source relative to the template root.
        /// </summary>
        Local = 1,

        /// <summary>
        /// The value came from style.
        /// </summary>
        Style = 2,

        /// <summary>
        /// The value was inherited from the parent (e.g. run - paragraph).
        /// </summary>
        Parent = 3,

        /// <summary>
        /// The value came from property metadata.
        /// </summary>
        Default = 4,
    }
}
