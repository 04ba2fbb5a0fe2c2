using System;
using System.Linq;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents a field which is not supported.
    /// </summary>
    public class NotSupportedField : CodeBasedField
    {
        /// <summary>
        /// Field type.
        /// </summary>
        public static readonly string FieldType = "NOT_SUPPORTED";

        private static readonly string NotSupportedFieldText = "Not supported field expression!";

        private DocumentFragment fieldCode;

        /// <summary>
        /// Gets the field type name.
        /// </summary>
        public override string FieldTypeName
        {
            get
            {
                return FieldType;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NotSupportedField"/> class.
        /// </summary>
        public NotSupportedField()
            : this(string.Empty)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NotSupportedField"/> class.
        /// </summary>
        /// <param name="fieldCode">The field code.</param>
        public NotSupportedField(string fieldCode)
        {
            // A parameterless instance wraps an empty span, so the code fragment is never null.
            this.fieldCode = DocumentFragment.CreateFromInline(new Span(fieldCode));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="NotSupportedField"/> class.
        /// </summary>
        /// <param name="codeFragment">The code fragment.</param>
        public NotSupportedField(DocumentFragment codeFragment)
        {
            // A deep copy is taken so later edits to the caller's fragment do not reach this
            // field.
            this.fieldCode = codeFragment.CreateDeepCopy();
        }

        /// <summary>
        /// Gets the code fragment of the field.
        /// </summary>
        /// <returns>The code fragment.</returns>
        protected override DocumentFragment GetCodeFragment()
        {
            // The stored code spans take on the field start's default span style, so the code text
            // matches the formatting around it; this changes the stored fragment itself on every
            // call.
            if (this.FieldStart != null && this.FieldStart.DefaultSpanStyle != null)
            {
                foreach (var inline in this.fieldCode.GetInlines())
                {
                    if (inline is Span)
                    {
                        inline.CopyPropertiesFromStyle(this.FieldStart.DefaultSpanStyle);
                    }
                }
            }
            return this.fieldCode;
        }

        /// <summary>
        /// Gets the result fragment.
        /// </summary>
        /// <returns>The resul fragment.</returns>
        protected override DocumentFragment GetResultFragment()
        {
            // The result is always this fixed text; only the code is kept, so the field can be
            // written back out unchanged.
            return this.CreateFragmentFromText(NotSupportedField.NotSupportedFieldText);
        }

        /// <summary>
        /// Copies properties from the specified field.
        /// </summary>
        /// <param name="fromField">From field.</param>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);

            CodeBasedField codedField = (CodeBasedField)fromField;

            // The source is cast only to CodeBasedField, so the code of any code-based field can
            // be copied into a placeholder.
            this.fieldCode = codedField.CodeFragment.CreateDeepCopy();
        }

        /// <summary>
        /// Creates a new instance of the field.
        /// </summary>
        /// <returns>Created instance.</returns>
        public override Field CreateInstance()
        {
            return new NotSupportedField();
        }
    }
}
