/*
 * Start marker of a hyperlink range that carries the link's HyperlinkInfo, which is also its XAML
 * content property; cloning copies properties but no content.
 */
using System.Windows.Markup;

namespace Telerik.WinForms.Documents.Model
{
    [ContentProperty("HyperlinkInfo")]
    public class HyperlinkRangeStart : FieldRangeStartBase, IHyperlinkRangeMarker
    {
        [XamlSerializable]
        public HyperlinkInfo HyperlinkInfo
        {
            get;
            set;
        }

        public HyperlinkRangeStart()
        {
        }

        /// <summary>
        /// A null source info leaves this marker's info untouched; otherwise the marker gets a deep
        /// copy, so the two markers never share one object.
        /// </summary>
        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);
            HyperlinkRangeStart fromElement2 = (HyperlinkRangeStart)fromElement;
            if (fromElement2.HyperlinkInfo != null)
                this.HyperlinkInfo = fromElement2.HyperlinkInfo.CreateDeepCopy();
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new HyperlinkRangeStart();
        }
    }
}
