using System.Collections.Generic;
using System.Windows.Markup;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The start of a field in the document. It carries the field, whose current fragment (code, result or display
    /// name) stands between this marker and its end.
    /// </summary>
    [ContentProperty("Field")]
    public class FieldRangeStart : FieldRangeStartBase
    {
        private Field field;

        [XamlCompositePropertySerializable]
        public Field Field
        {
            get
            {
                return this.field;
            }
            set
            {
                if (this.field != null && object.ReferenceEquals(this.field.FieldStart, this))
                {
                    this.field.FieldStart = null;
                }

                this.field = value;
                if (this.field != null)
                {
                    this.field.FieldStart = this;
                }
            }
        }

        private StyleDefinition defaultSpanStyle;

        /// <summary>
        /// The formatting that new spans of the field's fragments take; a field whose formatting was never
        /// recorded (e.g. imported with its style ignored) gives plain spans.
        /// </summary>
        public StyleDefinition DefaultSpanStyle
        {
            get
            {
                if (this.defaultSpanStyle == null)
                {
                    this.defaultSpanStyle = new Span().ExtractStyleFromLocalProperties();
                }

                return this.defaultSpanStyle;
            }

            set
            {
                this.defaultSpanStyle = value;
            }
        }

        internal void UpdateDefaultSpanStyle(Span span)
        {
            this.DefaultSpanStyle = span.ExtractStyleFromLocalProperties();
        }

        internal void UpdateDefaultSpanStyle(StyleDefinition style)
        {
            this.DefaultSpanStyle = style;
        }

        /// <summary>
        /// Rebuilds the field's fragments.
        /// </summary>
        public void Update()
        {
            if (this.Field != null)
            {
                this.Field.Document = this.GetRootDocument();
                this.Field.Update();
            }
        }

        /// <summary>
        /// Keeps the page numbers the field depends on as the layout has them now, so a later update gives the same
        /// result while the layout changes.
        /// </summary>
        internal void CachePaginationInformation()
        {
            if (this.Field != null)
            {
                Dictionary<string, object> state = new Dictionary<string, object>();
                this.Field.SaveState(state, true);
                this.Field.RestoreState(state);
            }
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new FieldRangeStart();
        }

        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            base.CopyPropertiesFromOverride(fromElement);
            FieldRangeStart from = (FieldRangeStart)fromElement;
            this.DefaultSpanStyle = from.DefaultSpanStyle;
        }

        protected override void CopyContentFromOverride(DocumentElement fromElement)
        {
            FieldRangeStart from = (FieldRangeStart)fromElement;
            if (from.Field != null)
            {
                this.Field = from.Field.CreateDeepCopy();
            }
        }
    }
}
