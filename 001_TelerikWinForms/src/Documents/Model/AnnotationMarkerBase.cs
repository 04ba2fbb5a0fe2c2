/*
 * Base for inline markers that link a spot in the document to an annotation through a numeric
 * AnnotationID, which is serialized to XAML. It makes exactly one side of a marker skippable,
 * marks markers as copyable and gives them an AnnotationMarkerLayoutBox. It also carries the ID
 * across when properties are copied.
 */
namespace Telerik.WinForms.Documents.Model
{
    public abstract class AnnotationMarkerBase : Inline
    {
        [XamlSerializable]
        public int AnnotationID { get; set; }

        public abstract bool SkipPositionBefore { get; }

        /// <summary>
        /// Always the opposite of SkipPositionBefore, so exactly one side of a marker is skipped.
        /// </summary>
        public bool SkipPositionAfter
        {
            get
            {
                return !this.SkipPositionBefore;
            }
        }

        /// <summary> Gets whether or not this document element is copyable. </summary>
        public override bool IsCopyable
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Delete, Backspace and selection deletion all default to PreserveAnnotation, and derived
        /// markers may override each one separately.
        /// </summary>
        public virtual AnnotationMarkerDeleteBehavior DeleteBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.PreserveAnnotation;
            }
        }

        public virtual AnnotationMarkerDeleteBehavior BackspaceBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.PreserveAnnotation;
            }
        }

        public virtual AnnotationMarkerDeleteBehavior DeleteSelectedBehavior
        {
            get
            {
                return AnnotationMarkerDeleteBehavior.PreserveAnnotation;
            }
        }

        public override Layout.LayoutBox CreateLayoutBox(DocumentStructure.DocumentStructureCollection documentCollection)
        {
            return new Telerik.WinForms.Documents.Layout.AnnotationMarkerLayoutBox(this, documentCollection);
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);

            // Throws InvalidCastException if the source is not a marker. By this point the base
            // call has already copied the hyperlink URL and target.
            AnnotationMarkerBase annotationInfo = (AnnotationMarkerBase)fromElement;

            this.AnnotationID = annotationInfo.AnnotationID;
        }
    }
}
