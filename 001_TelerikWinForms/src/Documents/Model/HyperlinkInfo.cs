/*
 * Holds a hyperlink's target address, anchor flag and target frame for a hyperlink range start.
 */
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The element associated with each HyperlinkRangeStart instance.
    /// </summary>
    public class HyperlinkInfo
    {
        [XamlSerializable("")]
        public string NavigateUri
        {
            get;
            set;
        }

        [XamlSerializable(false)]
        public bool IsAnchor
        {
            get;
            set;
        }

        [XamlSerializable(HyperlinkTargets.Blank)]
        public HyperlinkTargets Target
        {
            get;
            set;
        }

        public HyperlinkInfo()
        {
        }

        /// <summary>
        /// Copies all three values into a new instance, so the copy can be edited without touching
        /// this one; sharing the string is harmless because strings are immutable.
        /// </summary>
        public HyperlinkInfo CreateDeepCopy()
        {
            HyperlinkInfo info = new HyperlinkInfo();
            info.NavigateUri = this.NavigateUri;
            info.IsAnchor = this.IsAnchor;
            info.Target = this.Target;
            return info;
        }
    }
}
