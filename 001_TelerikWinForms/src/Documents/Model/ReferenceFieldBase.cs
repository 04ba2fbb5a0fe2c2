using System.Linq;
using Telerik.WinForms.Documents.Model.Fields;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Reference field.
    /// </summary>
    public abstract class ReferenceFieldBase : CodeBasedField
    {
        /// <summary>
        /// Prefixed with the hidden bookmark marker, so bookmarks created for references are
        /// treated as hidden.
        /// </summary>
        internal static readonly string REF_PREFIX = BookmarkRangeStart.HiddenPrefix + "Ref";
        private static readonly string HyperlinkSwitch = "\\h";
        private static readonly string RelativePositionSwitch = "\\p";
        private static readonly string RelativePositionAbove = "above";
        private static readonly string RelativePositionBelow = "below";
        private readonly FieldProperty bookmarkName;
        private bool shouldCreateHyperlink;
        private bool shouldDisplayRelativePosition;

        /// <summary>
        /// the message to show if reference source is not found;
        /// </summary>
        protected static readonly string ReferenceSourceNotFoundError = "Reference source not found.";

        /// <summary>
        /// Bookmark name argument property.
        /// </summary>
        public static readonly FieldPropertyDefinition BookmarkNameProperty = new FieldPropertyDefinition("BookmarkName");

        /// <summary>
        /// Initializes a new instance of the <see cref="ReferenceFieldBase"/> class.
        /// </summary>
        public ReferenceFieldBase()
        {
            this.bookmarkName = new FieldProperty(this, ReferenceFieldBase.BookmarkNameProperty);
        }

        /// <summary>
        /// Gets or sets the name of the bookmark.
        /// </summary>
        [XamlSerializable]
        public string BookmarkName
        {
            get
            {
                return this.bookmarkName.GetValue();
            }
            set
            {
                // Nested-field values are always re-set, since their result may differ even when
                // the current text compares equal.
                if (!this.bookmarkName.IsNestedField && this.bookmarkName.GetValue() == value)
                {
                    return;
                }
                this.bookmarkName.SetValue(value);
                this.InvalidateCode();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the reference field will be displayed as hyperlink.
        /// </summary>
        [XamlSerializable(false)]
        public bool ShouldCreateHyperlink
        {
            get
            {
                return this.shouldCreateHyperlink;
            }
            set
            {
                if (this.shouldCreateHyperlink != value)
                {
                    this.shouldCreateHyperlink = value;
                    this.InvalidateCode();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the reference field will be displayed relative to its position in the document.
        /// </summary>
        [XamlSerializable(false)]
        public bool ShouldDisplayRelativePosition
        {
            get
            {
                return this.shouldDisplayRelativePosition;
            }
            set
            {
                if (this.shouldDisplayRelativePosition != value)
                {
                    this.shouldDisplayRelativePosition = value;
                    this.InvalidateCode();
                }
            }
        }

        /// <summary>
        /// Get the Relative representation of the field ('above' or 'below').
        /// </summary>
        /// <param name="bookmarkPosition">the position of the bookmark.</param>
        /// <param name="currentPosition">the position of the field.</param>
        /// <returns>Relative text below or above</returns>
        protected DocumentFragment GetRelativePositionString(DocumentPosition bookmarkPosition, DocumentPosition currentPosition)
        {
            // Only a bookmark strictly before the field gives 'above'; the same position gives
            // 'below'.
            if (bookmarkPosition < currentPosition)
            {
                return this.CreateFragmentFromText(ReferenceFieldBase.RelativePositionAbove);
            }
            else
            {
                return this.CreateFragmentFromText(ReferenceFieldBase.RelativePositionBelow);
            }
        }

        /// <summary>
        /// Initialize the properties of the field from the field code expression.
        /// </summary>
        /// <param name="fieldCodeExpression">The field code expression.</param>
        protected override void CopyPropertiesFromCodeExpression(Model.Fields.CodeExpressions.FieldCodeExpression fieldCodeExpression)
        {
            // The switches are read as flags with no argument; their setters call InvalidateCode,
            // so the code is rebuilt from these values.
            this.bookmarkName.SetValue(fieldCodeExpression.FieldArgumentNode);

            this.ShouldCreateHyperlink = fieldCodeExpression.ContainsSwitch(ReferenceFieldBase.HyperlinkSwitch);
            this.ShouldDisplayRelativePosition = fieldCodeExpression.ContainsSwitch(ReferenceFieldBase.RelativePositionSwitch);
        }

        /// <summary>
        /// Extend this method to build a code string with either the help of the ExpressionBuilder or otherwised process the code fragment.
        /// </summary>
        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.bookmarkName);

            // Switch order in the rebuilt code is fixed: hyperlink first, then relative position.
            if (this.ShouldCreateHyperlink)
            {
                this.CodeBuilder.AddSwitch(ReferenceFieldBase.HyperlinkSwitch);
            }

            if (this.ShouldDisplayRelativePosition)
            {
                this.CodeBuilder.AddSwitch(ReferenceFieldBase.RelativePositionSwitch);
            }
        }

        /// <summary>
        /// Copies the properties from the specified field.
        /// </summary>
        /// <param name="fromField">From field.</param>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);

            ReferenceFieldBase typedField = (ReferenceFieldBase)fromField;

            this.bookmarkName.CopyPropertiesFrom(typedField.bookmarkName);

            // Copied through the setters, so a changed flag invalidates this field's code.
            this.ShouldCreateHyperlink = typedField.ShouldCreateHyperlink;
            this.ShouldDisplayRelativePosition = typedField.ShouldDisplayRelativePosition;
        }
    }
}
