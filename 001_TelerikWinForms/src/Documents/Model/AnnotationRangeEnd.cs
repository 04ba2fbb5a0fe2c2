/*
 * Closing marker of an annotation range, which links to its opening marker and gives both markers
 * the same AnnotationID. Each instance reserves an ID from AnnotationIdGenerator when it is
 * constructed. Pairing can happen through the Start setter, CreatePairedStart or PairWithStart; it
 * sets both back-references directly and then stamps the reserved ID on both markers. Derived
 * classes supply the concrete start type and can add their own steps after pairing.
 */
namespace Telerik.WinForms.Documents.Model
{
    public abstract class AnnotationRangeEnd : AnnotationRangeMarkerBase
    {
        /// <summary>
        /// Reserved once per instance, so pairing again with another start reuses the same ID.
        /// </summary>
        private readonly int generatedAnnotationId;

        private AnnotationRangeStart start;

        protected abstract AnnotationRangeStart CreateRangeStartInstance();

        public AnnotationRangeEnd()
        {
            this.generatedAnnotationId = AnnotationIdGenerator.GetNext();
        }

        public AnnotationRangeStart Start
        {
            get
            {
                return this.start;
            }
            set
            {
                if (this.start != value)
                {
                    this.PairWithStart(value);
                }
            }
        }

        public override bool IsPaired
        {
            get
            {
                return this.Start != null;
            }
        }

        protected internal virtual bool CreatePairedStartOnCopy
        {
            get
            {
                return false;
            }
        }

        public virtual void UpdateAnnotationID()
        {
            if (this.Start != null)
            {
                // Overwrites any ID either marker had: an end constructed with reserved ID 7
                // leaves both markers at 7.
                int suggestedAnnotationId = this.generatedAnnotationId;
                this.AnnotationID = suggestedAnnotationId;
                this.Start.AnnotationID = suggestedAnnotationId;
            }
        }

        /// <summary>
        /// Method is used to create start range for the end when.
        /// </summary>
        public virtual AnnotationRangeStart CreatePairedStart()
        {
            AnnotationRangeStart annotationRangeStart = this.CreateRangeStartInstance();
            this.PairWithStart(annotationRangeStart);
            return annotationRangeStart;
        }

        /// <summary>
        /// Pairs the end instance with range start
        /// </summary>
        public void PairWithStart(AnnotationRangeStart annotationRangeStart)
        {
            // The silent setters bypass the End and Start properties, whose setters would call
            // back into this method.
            this.SetAnnotationRangeStartSilentnly(annotationRangeStart);
            annotationRangeStart.SetAnnotationRangeEndSilentnly(this);

            // By default UpdateAnnotationID then replaces this value with the reserved ID, so it
            // only stands if an override leaves it in place.
            annotationRangeStart.AnnotationID = this.AnnotationID;
            this.UpdateAnnotationID();
            this.PairWithStartOverride(annotationRangeStart);
        }

        /// <summary>
        /// Method is used to allow derived classes to implement additional logic when pair is done.
        /// </summary>
        protected virtual void PairWithStartOverride(AnnotationRangeStart annotationRangeStart)
        {
        }

        internal void SetAnnotationRangeStartSilentnly(AnnotationRangeStart start)
        {
            this.start = start;
        }
    }
}
