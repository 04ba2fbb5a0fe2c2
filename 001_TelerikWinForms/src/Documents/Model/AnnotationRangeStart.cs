/*
 * Opening marker of an annotation range, which holds its closing marker. It exposes overridable
 * rules for the range: whether positions inside it are skipped, and whether it may be deleted or
 * edited. By default the range is not skipped and may be deleted and edited.
 */
namespace Telerik.WinForms.Documents.Model
{
    public abstract class AnnotationRangeStart : AnnotationRangeMarkerBase
    {
        private AnnotationRangeEnd end;

        public AnnotationRangeEnd End
        {
            get
            {
                return this.end;
            }
            set
            {
                if (this.end != value)
                {
                    this.end = value;
                    if (this.end != null)
                    {
                        // Assigning through Start makes the end run PairWithStart, which sets both
                        // links and gives both markers the end's reserved ID.
                        this.end.Start = this;
                    }
                }
            }
        }

        public override bool IsPaired
        {
            get
            {
                return this.End != null;
            }
        }

        public virtual bool SkipPositionsInRange
        {
            get
            {
                return false;
            }
        }

        public virtual bool IsRangeDeletable
        {
            get
            {
                return true;
            }
        }

        public virtual bool IsRangeEditable
        {
            get
            {
                return true;
            }
        }

        internal void SetAnnotationRangeEndSilentnly(AnnotationRangeEnd end)
        {
            this.end = end;
        }
    }
}
