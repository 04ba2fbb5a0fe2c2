using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Style reference field.
    /// </summary>
    public class StyleReferenceField : CodeBasedField
    {
        /// <summary>
        /// Field type.
        /// </summary>
        public static readonly string FieldType = "STYLEREF";

        /// <summary>
        /// Invali style name error message
        /// </summary>
        public static readonly string InvalidStyleNameError = "No style name specified!";

        /// <summary>
        /// No preceding paragraph with specified style name message
        /// </summary>
        public static readonly string NoPrevParagraphWithSuchStyleNameError = "Error! No text of specified style in document.";

        /// <summary>
        /// The switch for specify -s.
        /// </summary>
        private static readonly string ShouldDisplayBulletSwitch = @"\s";

        /// <summary>
        /// The default paragraph value
        /// </summary>
        private static readonly string DefaultDisplayBullet = "0";

        /// <summary>
        /// The style name property.
        /// </summary>
        public static readonly FieldPropertyDefinition StyleNameProperty = new FieldPropertyDefinition("StyleName");

        private readonly FieldProperty styleName;
        /// <summary>
        /// Set from the presence of the \s switch alone; the switch takes no argument here.
        /// </summary>
        private bool shouldDisplayBullet;

        /// <summary>
        /// Gets or sets the name of the style.
        /// </summary>
        [XamlSerializable]
        public string StyleName
        {
            get
            {
                return this.styleName.GetValue();
            }
            set
            {
                if (!this.styleName.IsNestedField && this.styleName.GetValue() == value)
                {
                    return;
                }
                this.styleName.SetValue(value);
                this.InvalidateCode();
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the style reference field should display a bullet.
        /// </summary>
        [XamlSerializable]
        public bool ShouldDisplayBullet
        {
            get
            {
                return this.shouldDisplayBullet;
            }
            set
            {
                if (this.shouldDisplayBullet != value)
                {
                    this.shouldDisplayBullet = value;
                    this.InvalidateCode();
                }
            }
        }

        /// <summary>
        /// Gets the field type name.
        /// </summary>
        public override string FieldTypeName
        {
            get
            {
                return StyleReferenceField.FieldType;
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StyleReferenceField"/> class.
        /// </summary>
        public StyleReferenceField()
        {
            this.styleName = new FieldProperty(this, StyleReferenceField.StyleNameProperty);
        }

        /// <summary>
        /// Initialize the properties of the field from the field code expression.
        /// </summary>
        /// <param name="fieldCodeExpression">The field code expression.</param>
        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            this.styleName.SetValue(fieldCodeExpression.FieldArgumentNode);

            this.ShouldDisplayBullet = fieldCodeExpression.ContainsSwitch(StyleReferenceField.ShouldDisplayBulletSwitch);
        }

        /// <summary>
        /// Extend this method to build a code string with either the help of the ExpressionBuilder or otherwised process the code fragment.
        /// </summary>
        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.styleName);

            if (this.ShouldDisplayBullet)
            {
                this.CodeBuilder.AddSwitch(StyleReferenceField.ShouldDisplayBulletSwitch);
            }
        }

        /// <summary>
        /// Copies properties from the specified field.
        /// </summary>
        /// <param name="fromField">From field.</param>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);

            StyleReferenceField typedField = (StyleReferenceField)fromField;

            this.styleName.CopyPropertiesFrom(typedField.styleName);
            this.ShouldDisplayBullet = typedField.ShouldDisplayBullet;
        }

        /// <summary>
        /// Gets the result fragment.
        /// </summary>
        /// <returns>The document fragment.</returns>
        protected override DocumentFragment GetResultFragment()
        {
            if (string.IsNullOrEmpty(this.StyleName))
            {
                return this.CreateFragmentFromText(StyleReferenceField.InvalidStyleNameError);
            }

            // Searches backwards from the paragraph holding the field start, which is assumed to
            // be a Paragraph.
            Paragraph prevParagraphWithSpecStyle = FieldsHelperMethods.GetPreviousParagraphWithStyle(this.StyleName, this.Document, (Paragraph)this.FieldStart.Parent, false);

            if (prevParagraphWithSpecStyle == null)
            {
                return this.CreateFragmentFromText(StyleReferenceField.NoPrevParagraphWithSuchStyleNameError);
            }

            // With the switch on, a matching paragraph outside a list gives the fixed text "0"
            // instead of its list label.
            if (!prevParagraphWithSpecStyle.IsInList && this.ShouldDisplayBullet)
            {
                return this.CreateFragmentFromText(StyleReferenceField.DefaultDisplayBullet);
            }
            else if (this.ShouldDisplayBullet)
            {
                // Inside a list the paragraph's list label text is shown in place of its content.
                return this.CreateFragmentFromText(this.Document.ListManager.GetListItemString(prevParagraphWithSpecStyle, true));
            }

            DocumentSelection selection = new DocumentSelection(this.Document);

            DocumentPosition docPosStart = new DocumentPosition(this.Document);
            docPosStart.MoveToStartOfDocumentElement(prevParagraphWithSpecStyle);

            DocumentPosition docPosEnd = new DocumentPosition(this.Document);
            docPosEnd.MoveToEndOfDocumentElement(prevParagraphWithSpecStyle);

            // The selection covers the whole matching paragraph from start to end, so its entire
            // content becomes the result.
            selection.SetSelectionStart(docPosStart);
            selection.AddSelectionEnd(docPosEnd);

            DocumentFragment resultFragment = selection.CopySelectedDocumentElementsWithFieldResults(true);
            // Tracked revisions are removed so the copied text shows no change marks.
            resultFragment = resultFragment.CreateFragmentWithoutRevisions();

            return resultFragment;
        }

        /// <summary>
        /// Creates a new instance of the field.
        /// </summary>
        /// <returns>Created instance.</returns>
        public override Field CreateInstance()
        {
            return new StyleReferenceField();
        }
    }
}
