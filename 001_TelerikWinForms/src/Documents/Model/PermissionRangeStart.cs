using System.Windows.Markup;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The start of a range that the named user or group (or everyone) may edit in a protected document.
    /// </summary>
    [ContentProperty("Info")]
    public class PermissionRangeStart : AnnotationRangeStart
    {
        [XamlCompositePropertySerializable]
        public PermissionRangeInfo Info { get; set; }

        public override bool SkipPositionBefore
        {
            get { return false; }
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new PermissionRangeStart();
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);
            this.Info = ((PermissionRangeStart)fromElement).Info;
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
        }
    }
}
