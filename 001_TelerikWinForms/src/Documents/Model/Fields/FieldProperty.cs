using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;

namespace Telerik.WinForms.Documents.Model.Fields
{
    /// <summary>
    /// The value of one argument or switch of a field: plain text, or a nested field whose result gives the value.
    /// </summary>
    public class FieldProperty
    {
        private string value;

        public FieldProperty(Field owner, FieldPropertyDefinition propertyDefinition)
        {
            this.Owner = owner;
            this.PropertyDefinition = propertyDefinition;
            owner.RegisterProperty(this);
        }

        public Field Owner { get; private set; }

        public FieldPropertyDefinition PropertyDefinition { get; private set; }

        /// <summary>
        /// The nested field, when the value comes from one.
        /// </summary>
        public Field Field { get; private set; }

        public bool IsNestedField
        {
            get { return this.Field != null; }
        }

        /// <summary>
        /// The text value; for a nested field, the text of its current result.
        /// </summary>
        public string GetValue()
        {
            if (this.IsNestedField)
            {
                DocumentFragment result = this.Field.ResultFragment;
                return result != null ? result.GetText() : string.Empty;
            }

            return this.value;
        }

        public void SetValue(string value)
        {
            this.Field = null;
            this.value = value;
        }

        public void SetValue(Field nestedField)
        {
            this.Field = nestedField;
            this.value = null;
        }

        /// <summary>
        /// Takes the value of a parsed argument: a nested field or its text; null clears the value.
        /// </summary>
        public void SetValue(IFieldArgumentNode argument)
        {
            NestedFieldArgumentNode nested = argument as NestedFieldArgumentNode;
            if (nested != null)
            {
                this.SetValue(nested.Field);
            }
            else
            {
                this.SetValue(argument != null ? argument.Text : null);
            }
        }

        public void CopyPropertiesFrom(FieldProperty fromProperty)
        {
            if (fromProperty.IsNestedField)
            {
                this.SetValue(fromProperty.Field.CreateDeepCopy());
            }
            else
            {
                this.SetValue(fromProperty.value);
            }
        }
    }
}
