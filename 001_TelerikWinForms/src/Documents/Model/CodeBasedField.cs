/*
 * Generates a field's code from typed properties instead of keeping it as text. Each property
 * lives in a FieldProperty that can hold a plain string or a nested field. A setter that changes a
 * value clears a validity flag. The next GetCodeFragment then resets the shared FieldCodeBuilder,
 * lets the subclass add its argument and switches through BuildCodeOverride, and appends the three
 * formatting switches. Parsed code flows the other way through
 * CopyPropertiesFrom(FieldCodeExpression), which reads the switches and hands the expression to
 * the subclass hook. Field reads the same flag through IsCodeValid to decide when to rebuild.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using Telerik.WinForms.Documents.Layout;
using System.Windows;

namespace Telerik.WinForms.Documents.Model
{
    public abstract class CodeBasedField : Field
    {
        /// <summary>
        /// Switch tokens as they appear in field code; the backslash is escaped, so each string is
        /// two characters, such as \@.
        /// </summary>
        private static readonly string DateTimeFormattingSwitch = "\\@";
        private static readonly string GeneralFormattingSwitch = "\\*";
        private static readonly string NumericFormattingSwitch = "\\#";

        public static readonly FieldPropertyDefinition DateTimeFormattingProperty =
            new FieldPropertyDefinition("DateTimeFormatting");

        public static readonly FieldPropertyDefinition GeneralFormattingProperty =
            new FieldPropertyDefinition("GeneralFormatting");

        public static readonly FieldPropertyDefinition NumericFormattingProperty =
            new FieldPropertyDefinition("NumericFormatting");

        /// <summary>
        /// Shared across rebuilds: GetCodeFragment calls Reset before each build, so switches from
        /// an earlier build do not pile up.
        /// </summary>
        private readonly FieldCodeBuilder codeBuilder;
        /// <summary>
        /// Starts false, so the first read of the code always builds it, and every InvalidateCode
        /// sets it back to false.
        /// </summary>
        private bool isCodeValid;

        private readonly FieldProperty dateTimeFormatting;
        private readonly FieldProperty generalFormatting;
        private readonly FieldProperty numericFormatting;

        protected FieldCodeBuilder CodeBuilder
        {
            get { return this.codeBuilder; }
        }

        public string FieldCode
        {
            get
            {
                return this.GetCodeFragment().GetText();
            }
        }

        [XamlSerializable]
        public string DateTimeFormatting
        {
            get
            {
                return this.dateTimeFormatting.GetValue();
            }
            set
            {
                // A nested field always counts as different, so assigning a string replaces it
                // even when its text matches; only an equal plain value leaves the code untouched.
                bool doesValueDiffer = this.dateTimeFormatting.IsNestedField || this.dateTimeFormatting.GetValue() != value;
                if (doesValueDiffer)
                {
                    this.dateTimeFormatting.SetValue(value);
                    this.InvalidateCode();
                }
            }
        }

        [XamlSerializable]
        public string GeneralFormatting
        {
            get
            {
                return this.generalFormatting.GetValue();
            }
            set
            {
                // Same rule as DateTimeFormatting, written as an early return.
                if (!this.generalFormatting.IsNestedField && this.generalFormatting.GetValue() == value)
                {
                    return;
                }
                this.generalFormatting.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public string NumericFormatting
        {
            get
            {
                return this.numericFormatting.GetValue();
            }
            set
            {
                if (!this.numericFormatting.IsNestedField && this.numericFormatting.GetValue() == value)
                {
                    return;
                }
                this.numericFormatting.SetValue(value);
                this.InvalidateCode();
            }
        }

        internal virtual bool PreserveFieldOnUpdate
        {
            get 
            {
                return false;
            }
        }

        public CodeBasedField()
        {
            // FieldTypeName is virtual and is read here before the subclass constructor has run,
            // so an override must not depend on instance fields. The formatting properties are
            // created before any subclass properties.
            this.codeBuilder = new FieldCodeBuilder(this.FieldTypeName);

            this.dateTimeFormatting = new FieldProperty(this, DateTimeFormattingProperty);
            this.generalFormatting = new FieldProperty(this, GeneralFormattingProperty);
            this.numericFormatting = new FieldProperty(this, NumericFormattingProperty);
        }

        /// <summary>
        /// Reads the three formatting switches by name, then runs the subclass hook on the same
        /// expression for the argument and any subclass switches.
        /// </summary>
        public void CopyPropertiesFrom(FieldCodeExpression fieldCodeExpression)
        {
            this.dateTimeFormatting.SetValue(fieldCodeExpression.GetSwitchArgument(DateTimeFormattingSwitch));
            this.generalFormatting.SetValue(fieldCodeExpression.GetSwitchArgument(GeneralFormattingSwitch));
            this.numericFormatting.SetValue(fieldCodeExpression.GetSwitchArgument(NumericFormattingSwitch));

            this.CopyPropertiesFromCodeExpression(fieldCodeExpression);
        }

        protected virtual void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
        }

        /// <summary>
        /// Order of the generated code: the subclass argument and switches come first and the
        /// formatting switches follow. For a merge field that is its property path, \b and \f, then
        /// \@, \* and \#.
        /// </summary>
        private void BuildCode()
        {
            this.BuildCodeOverride();

            this.CodeBuilder.AddSwitch(DateTimeFormattingSwitch, this.dateTimeFormatting);
            this.CodeBuilder.AddSwitch(GeneralFormattingSwitch, this.generalFormatting);
            this.CodeBuilder.AddSwitch(NumericFormattingSwitch, this.numericFormatting);
        }

        protected virtual void BuildCodeOverride()
        {
        }

        protected void InvalidateCode()
        {
            this.isCodeValid = false;
        }

        /// <summary>
        /// Rebuilds the builder only when the flag is false, but makes a new fragment from the
        /// builder on every call. When the field has a start marker, each span takes the marker's
        /// default span style, which Field.UpdateDefaultSpanStyle takes from the first meaningful
        /// span of the previous code.
        /// </summary>
        protected override DocumentFragment GetCodeFragment()
        {
            if (!this.isCodeValid)
            {
                this.CodeBuilder.Reset();
                this.BuildCode();
                this.isCodeValid = true;
            }

            DocumentFragment fragment = new DocumentFragment();
            IEnumerable<Inline> codeFragmentElements = this.CodeBuilder.GetCodeExpressionFragment();
            if (this.FieldStart != null)
            {
                foreach (Inline inline in codeFragmentElements.Where(i => i is Span))
                {
                    inline.CopyPropertiesFromStyle(this.FieldStart.DefaultSpanStyle);
                }
            }
            fragment.AddRange(codeFragmentElements.CastCovariant<Inline, DocumentElement>());

            return fragment;
        }

        /// <summary>
        /// Puts the fragment into a scratch RadDocument and wraps everything from its first to its
        /// last position in one hyperlink. It then selects all and returns the copied selection in
        /// place of the passed fragment.
        /// </summary>
        protected DocumentFragment MakeHyperlinkFragment(DocumentFragment fragment, HyperlinkInfo hyperlinkInfo)
        {
            RadDocument doc = new RadDocument();
            doc.InsertFragmentPublicSubstitute(fragment);

            DocumentPosition startPosition = new DocumentPosition(doc);
            DocumentPosition endPosition = new DocumentPosition(doc);
            endPosition.MoveToLastPositionInDocument();

            doc.InsertHyperlinkPublicSubstitute(startPosition, endPosition, hyperlinkInfo);
            doc.Selection.SelectAll();

            fragment = doc.Selection.CopySelectedDocumentElements(false);
            return fragment;
        }

        /// <summary>
        /// Throws InvalidCastException when fromField is not a CodeBasedField. The base copy runs
        /// first, so the fragments are copied before the formatting properties.
        /// </summary>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);            
            CodeBasedField fromCodeField = (CodeBasedField)fromField;

            this.dateTimeFormatting.CopyPropertiesFrom(fromCodeField.dateTimeFormatting);
            this.generalFormatting.CopyPropertiesFrom(fromCodeField.generalFormatting);
            this.numericFormatting.CopyPropertiesFrom(fromCodeField.numericFormatting);
            // The code builder is not copied, so the code is rebuilt from the copied properties
            // on the next read.
            this.InvalidateCode();
        }

        protected string GetNumberResultWithFormatting(int number)
        {        
            return FieldsHelperMethods.GetNumberResultWithFormatting(number, this.GeneralFormatting);
        }

        /// <summary>
        /// Field.EnsureInitialized and Field.Update read this to decide whether the code fragment
        /// must be rebuilt.
        /// </summary>
        protected override bool IsCodeValid()
        {
            return this.isCodeValid;
        }
    }
}
