using System.Linq;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Sequential field.
    /// </summary>
    public class SequentialField : CodeBasedField
    {
        /// <summary>
        /// Field type.
        /// </summary>
        public static readonly string FieldType = "SEQ";

        private static readonly string InvalidSequenceIDError = "No sequence specified!";
        private static readonly string ShouldRestartCountingSwitch = @"\s";

        /// <summary>
        /// The sequence identifier property.
        /// </summary>
        public static readonly FieldPropertyDefinition SequenceIDProperty = new FieldPropertyDefinition("SequenceID");

        /// <summary>
        /// The restart counting on heading level property.
        /// </summary>
        public static readonly FieldPropertyDefinition RestartCountingOnHeadingLevelProperty = new FieldPropertyDefinition("RestartCountingOnHeadingLevel");

        private readonly FieldProperty sequenceID;
        private readonly FieldProperty restartCountingOnHeadingLevel;

        /// <summary>
        /// Gets the field type name.
        /// </summary>
        public override string FieldTypeName
        {
            get
            {
                return SequentialField.FieldType;
            }
        }

        /// <summary>
        /// Gets or sets the sequence identifier.
        /// </summary>
        [XamlSerializable]
        public string SequenceID
        {
            get
            {
                return this.sequenceID.GetValue();
            }
            set
            {
                if (!this.sequenceID.IsNestedField && this.sequenceID.GetValue() == value)
                {
                    return;
                }
                this.sequenceID.SetValue(value);
                this.InvalidateCode();
            }
        }

        /// <summary>
        /// Gets or sets the restart counting on heading level.
        /// <para></para>
        /// If the value is not the specified a number in range [1, 9] or the value is not specified the RestartCountingOnHeadingLevel will return null.
        /// </summary>
        [XamlSerializable]
        public int? RestartCountingOnHeadingLevel
        {
            get
            {
                // Any stored text that is not a whole number from 1 to 9, including empty, reads
                // as null, e.g. "12" or "x" gives null.
                return this.GetValidRestartLevelValue(this.restartCountingOnHeadingLevel.GetValue());
            }
            set
            {
                // Compared through the validated getter, so invalid stored text equals null and
                // setting null leaves it unchanged.
                if (!this.restartCountingOnHeadingLevel.IsNestedField && this.RestartCountingOnHeadingLevel == value)
                {
                    return;
                }

                if (!value.HasValue)
                {
                    // Null is stored as empty text, which the getter reads back as null.
                    this.restartCountingOnHeadingLevel.SetValue(string.Empty);
                }
                else
                {
                    // Values outside 1 to 9 throw here instead of being stored.
                    Telerik.WinForms.Documents.Utils.Guard.ThrowExceptionIfNotInRange(1, 9, value.Value, "RestartCountingOnHeadingLevel");

                    this.restartCountingOnHeadingLevel.SetValue(value.ToString());
                }

                this.InvalidateCode();
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SequentialField"/> class.
        /// </summary>
        public SequentialField()
        {
            this.sequenceID = new FieldProperty(this, SequenceIDProperty);
            this.restartCountingOnHeadingLevel = new FieldProperty(this, RestartCountingOnHeadingLevelProperty);
        }

        /// <summary>
        /// Initialize the properties of the field from the field code expression.
        /// </summary>
        /// <param name="fieldCodeExpression">The field code expression.</param>
        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            this.sequenceID.SetValue(fieldCodeExpression.FieldArgumentNode);
            // The raw switch argument is kept unchecked; validation happens only when the property
            // is read.
            this.restartCountingOnHeadingLevel.SetValue(fieldCodeExpression.GetSwitchArgument(ShouldRestartCountingSwitch));
        }

        private int? GetValidRestartLevelValue(string str)
        {
            int value;
            if (int.TryParse(str, out value) && value >= 1 && value <= 9)
            {
                return value;
            }
            return null;
        }

        /// <summary>
        /// Extend this method to build a code string with either the help of the ExpressionBuilder or otherwised process the code fragment.
        /// </summary>
        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.sequenceID);
            // The restart switch is passed with its stored text, so invalid or empty stored values
            // are written back unchanged.
            this.CodeBuilder.AddSwitch(SequentialField.ShouldRestartCountingSwitch, this.restartCountingOnHeadingLevel);
        }

        /// <summary>
        /// Copies the properties from the specified field.
        /// </summary>
        /// <param name="fromField">From field.</param>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);

            SequentialField typedField = (SequentialField)fromField;

            this.sequenceID.CopyPropertiesFrom(typedField.sequenceID);
            this.restartCountingOnHeadingLevel.CopyPropertiesFrom(typedField.restartCountingOnHeadingLevel);
        }

        /// <summary>
        /// Gets the result fragment.
        /// </summary>
        /// <returns>The document fragment.</returns>
        protected override DocumentFragment GetResultFragment()
        {
            if (string.IsNullOrEmpty(this.SequenceID))
            {
                return this.CreateFragmentFromText(SequentialField.InvalidSequenceIDError);
            }

            // Gives the start of the nearest earlier heading at the restart level, or null when no
            // restart applies.
            DocumentPosition startPosition = FieldsHelperMethods.GetStartPositionOfPreviousHeading(this.RestartCountingOnHeadingLevel, this.Document, (Paragraph)this.FieldStart.Parent, true);
            int itemNumber = 0;
            if (this.Document != null)
            {
                // Every sequence field in document order is visited up to and including this one;
                // each call rescans from the start, so cost grows with the number of earlier
                // fields.
                foreach (FieldRangeStart fieldInfo in this.Document.EnumerateChildrenOfType<FieldRangeStart>().Where(f => f.Field is SequentialField))
                {
                    if (startPosition != null)
                    {
                        DocumentPosition fieldPosition = new DocumentPosition(this.Document);
                        fieldPosition.MoveToStartOfDocumentElement(fieldInfo);

                        // The first field after the heading start resets the count once;
                        // startPosition is then cleared so later fields are not compared again.
                        if (fieldPosition > startPosition)
                        {
                            itemNumber = 0;
                            startPosition = null;
                        }
                    }
                    SequentialField field = (SequentialField)fieldInfo.Field;
                    // Only fields with the same identifier are counted, e.g. the third "Figure"
                    // field after the restart heading shows 3, however many "Table" fields lie
                    // between.
                    if (field.SequenceID == this.SequenceID)
                    {
                        itemNumber++;
                    }

                    // Compared by reference; a field not found in the document counts every
                    // matching field there.
                    if (field == this)
                    {
                        break;
                    }
                }
            }

            string text = this.GetNumberResultWithFormatting(itemNumber);

            return this.CreateFragmentFromText(text);
        }

        /// <summary>
        /// Creates a new instance of the field.
        /// </summary>
        /// <returns>Created instance.</returns>
        public override Field CreateInstance()
        {
            return new SequentialField();
        }
    }
}
