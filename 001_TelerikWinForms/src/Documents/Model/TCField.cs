/*
 * Represents a Word TC field, an entry for a table of contents or a similar list. Its entry text
 * is the field argument, \f gives a type identifier and an optional \l gives a level. Parsing a
 * field code fills the three FieldProperty values and the UseTCLevel flag. A change through any
 * setter calls InvalidateCode, so BuildCodeOverride writes the code again. The field shows no
 * result text of its own.
 */
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;

namespace Telerik.WinForms.Documents.Model
{
    public class TCField : CodeBasedField
    {
        public static readonly string FieldType = "TC";
        /// <summary>
        /// These are the switch names as written in the field code: \f carries the type identifier
        /// and \l the level.
        /// </summary>
        private static readonly string TypeIdentifierSwitch = "\\f";
        private static readonly string TCLevelsSwitch = "\\l";
        public static readonly FieldPropertyDefinition EntryTextProperty = new FieldPropertyDefinition("EntryText");
        public static readonly FieldPropertyDefinition TypeIdentifierProperty = new FieldPropertyDefinition("TypeIdentifier");
        public static readonly FieldPropertyDefinition TCLevelProperty = new FieldPropertyDefinition("TCLevel");

        /// <summary>
        /// Whether \l is written at all. It is kept apart from TCLevel so a bare \l with no level
        /// can be parsed and written back.
        /// </summary>
        private bool useTcLevel;

        private readonly FieldProperty entryText;
        private readonly FieldProperty typeIdentifier;
        private readonly FieldProperty tcLevel;

        public override string FieldTypeName
        {
            get { return TCField.FieldType; }
        }

        [XamlSerializable]
        public string EntryText
        {
            get 
            {
                return this.entryText.GetValue();
            }
            set
            {
                // The early return is taken only for a plain text value equal to the current one.
                // A property holding a nested field is always overwritten, and the code is
                // invalidated.
                if (!this.entryText.IsNestedField && this.entryText.GetValue() == value)
                {
                    return;
                }

                this.entryText.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public string TypeIdentifier
        {
            get
            {
                return this.typeIdentifier.GetValue();
            }
            set
            {
                if (!this.typeIdentifier.IsNestedField && this.typeIdentifier.GetValue() == value)
                {
                    return;
                }

                this.typeIdentifier.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public bool UseTCLevel
        {
            get
            {
                return this.useTcLevel;
            }
            set
            {
                if (this.useTcLevel != value)
                {
                    this.useTcLevel = value;
                    this.InvalidateCode();
                }
            }
        }

        [XamlSerializable]
        public string TCLevel
        {
            get
            {
                return this.tcLevel.GetValue();
            }
            set
            {
                if (!this.tcLevel.IsNestedField && this.tcLevel.GetValue() == value)
                {
                    return;
                }

                this.tcLevel.SetValue(value);
                this.InvalidateCode();
            }
        }
        
        public TCField()
        {
            this.entryText = new FieldProperty(this, EntryTextProperty);
            this.typeIdentifier = new FieldProperty(this, TypeIdentifierProperty);
            this.tcLevel = new FieldProperty(this, TCLevelProperty);
        }

        /// <summary>
        /// The field argument becomes EntryText, and the \f and \l arguments become the identifier
        /// and the level. The mere presence of \l sets UseTCLevel. Only UseTCLevel goes through its
        /// setter, so only it can invalidate the code here.
        /// </summary>
        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            this.entryText.SetValue(fieldCodeExpression.FieldArgumentNode);
            this.typeIdentifier.SetValue(fieldCodeExpression.GetSwitchArgument(TypeIdentifierSwitch));
            this.UseTCLevel = fieldCodeExpression.ContainsSwitch(TCLevelsSwitch);
            this.tcLevel.SetValue(fieldCodeExpression.GetSwitchArgument(TCLevelsSwitch));
        }

        /// <summary>
        /// Writes the argument, then \f with the type identifier, then \l only when UseTCLevel is
        /// set. The level follows \l only when TCLevel has text. For example, UseTCLevel true with
        /// an empty TCLevel gives a bare \l, and UseTCLevel false leaves out \l even if TCLevel is
        /// "2".
        /// </summary>
        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.entryText);

            this.CodeBuilder.AddSwitch(TypeIdentifierSwitch, this.typeIdentifier);

            if (this.UseTCLevel)
            {
                if (!string.IsNullOrEmpty(this.TCLevel))
                {
                    this.CodeBuilder.AddSwitch(TCLevelsSwitch, this.tcLevel);
                }
                else
                {
                    this.CodeBuilder.AddSwitch(TCLevelsSwitch);
                }
            }
        }

        /// <summary>
        /// Base state is copied first, and the cast throws for other field types. Each
        /// FieldProperty is copied through its own CopyPropertiesFrom rather than through its text
        /// value.
        /// </summary>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);
            TCField f = (TCField)fromField;

            this.entryText.CopyPropertiesFrom(f.entryText);
            this.typeIdentifier.CopyPropertiesFrom(f.typeIdentifier);

            this.UseTCLevel = f.UseTCLevel;
            this.tcLevel.CopyPropertiesFrom(f.tcLevel);
        }

        /// <summary>
        /// The result is an empty fragment, so the field takes up no visible text.
        /// </summary>
        protected override DocumentFragment GetResultFragment()
        {
            return this.CreateFragmentFromText(string.Empty);
        }

        public override Field CreateInstance()
        {
            return new TCField();
        }
    }
}
