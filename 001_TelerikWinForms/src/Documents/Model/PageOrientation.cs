/*
 * Page orientation given as rotation steps; Portrait and Landscape share the values of Rotate0 and
 * Rotate90.
 */
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Model
{
    public enum PageOrientation
    {
        /// <summary>
        /// EditorBrowsable with Never hides the rotation members from IntelliSense, leaving the two
        /// aliases visible.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        Rotate0,

        [EditorBrowsable(EditorBrowsableState.Never)]
        Rotate90,

        [EditorBrowsable(EditorBrowsableState.Never)]
        Rotate180,

        [EditorBrowsable(EditorBrowsableState.Never)]
        Rotate270,

        Portrait = Rotate0,
        Landscape = Rotate90,
    }
}
