/*
 * Fills a merge field from the current item of the document's mail merge data source. The property
 * path names a public property that is read by reflection. ConvertToString turns the value into
 * text, applying the formatting switches and letting the document's converting event replace it.
 * Non-empty text is wrapped in the before and after texts. The field keeps a separate display name
 * that shows the property path, and its code is the path followed by the \b and \f switches, ahead
 * of the base formatting switches.
 */
using System;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using System.Reflection;
using System.Windows;

namespace Telerik.WinForms.Documents.Model
{
    public class MergeField : CodeBasedField
    {
        /// <summary>
        /// The type name written into generated code; the base constructor passes it to the code
        /// builder.
        /// </summary>
        public static readonly string FieldType = "MERGEFIELD";
        private static readonly string TextBeforeIfNotEmptySwitch = "\\b";
        private static readonly string TextAfterIfNotEmptySwitch = "\\f";

        public static readonly FieldPropertyDefinition PropertyPathProperty = new FieldPropertyDefinition("PropertyPath");

        public static readonly FieldPropertyDefinition TextBeforeIfNotEmptyProperty =
            new FieldPropertyDefinition("TextBeforeIfNotEmpty");

        public static readonly FieldPropertyDefinition TextAfterIfNotEmptyProperty =
            new FieldPropertyDefinition("TextAfterIfNotEmpty");

        private readonly FieldProperty textBeforeIfNotEmpty;
        private readonly FieldProperty textAfterIfNotEmpty;
        private readonly FieldProperty propertyPath;

        internal override HeaderFooterFieldUpdateBehavior HeaderFooterUpdateBehavior
        {
            get
            {
                return HeaderFooterFieldUpdateBehavior.Explicit;
            }
        }

        /// <summary>
        /// True, so Field keeps the display name and the result as two separate fragments.
        /// </summary>
        public override bool HasDisplayNameFragment
        {
            get
            {
                return true;
            }
        }

        public override string FieldTypeName
        {
            get
            {
                return FieldType;
            }
        }

        [XamlSerializable]
        public string PropertyPath
        {
            get
            {
                return this.propertyPath.GetValue();
            }
            set
            {
                // As with the formatting properties, an equal plain value is ignored and any
                // change marks the code for rebuilding.
                if (!this.propertyPath.IsNestedField && this.propertyPath.GetValue() == value)
                {
                    return;
                }
                this.propertyPath.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public string TextBeforeIfNotEmpty
        {
            get
            {
                return this.textBeforeIfNotEmpty.GetValue();
            }
            set
            {
                if (!this.textBeforeIfNotEmpty.IsNestedField && this.textBeforeIfNotEmpty.GetValue() == value)
                {
                    return;
                }
                this.textBeforeIfNotEmpty.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable]
        public string TextAfterIfNotEmpty
        {
            get
            {
                return this.textAfterIfNotEmpty.GetValue();
            }
            set
            {
                if (!this.textAfterIfNotEmpty.IsNestedField && this.textAfterIfNotEmpty.GetValue() == value)
                {
                    return;
                }
                this.textAfterIfNotEmpty.SetValue(value);
                this.InvalidateCode();
            }
        }

        public MergeField()
        {
            this.propertyPath = new FieldProperty(this, PropertyPathProperty);

            this.textBeforeIfNotEmpty = new FieldProperty(this, TextBeforeIfNotEmptyProperty);
            this.textAfterIfNotEmpty = new FieldProperty(this, TextAfterIfNotEmptyProperty);
        }

        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            // The argument node is stored directly, so a nested field there stays nested. With no
            // argument the path is cleared through the property setter, which also marks the code
            // stale.
            if (fieldCodeExpression.FieldArgumentNode != null)
            {
                this.propertyPath.SetValue(fieldCodeExpression.FieldArgumentNode);
            }
            else
            {
                this.PropertyPath = null;
            }

            FieldSwitchNode switchNode = fieldCodeExpression.GetFieldSwitch(TextBeforeIfNotEmptySwitch);            
            // An absent \b or \f switch leaves the current value as it was.
            if (switchNode != null)
            {
                this.textBeforeIfNotEmpty.SetValue(switchNode.FieldArgumentNode);
            }

            switchNode = fieldCodeExpression.GetFieldSwitch(TextAfterIfNotEmptySwitch);
            if (switchNode != null)
            {
                this.textAfterIfNotEmpty.SetValue(switchNode.FieldArgumentNode);
            }
        }

        /// <summary>
        /// The base calls this right after resetting the builder, so these parts come before \@, \*
        /// and \#.
        /// </summary>
        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(propertyPath);
            this.CodeBuilder.AddSwitch(TextBeforeIfNotEmptySwitch, this.textBeforeIfNotEmpty);
            this.CodeBuilder.AddSwitch(TextAfterIfNotEmptySwitch, this.textAfterIfNotEmpty);
        }

        /// <summary>
        /// Throws InvalidCastException for a field of another type. The base call has already
        /// marked the code stale, and the rebuild waits for the next read, so the path and texts
        /// copied here are included in it.
        /// </summary>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);
            MergeField fromMergeField = (MergeField)fromField;

            this.propertyPath.CopyPropertiesFrom(fromMergeField.propertyPath);
            this.textBeforeIfNotEmpty.CopyPropertiesFrom(fromMergeField.textBeforeIfNotEmpty);
            this.textAfterIfNotEmpty.CopyPropertiesFrom(fromMergeField.textAfterIfNotEmpty);
        }

        /// <summary>
        /// Order: null gives empty, a string is used as is, a DateTime uses DateTimeFormatting, and
        /// anything else is tried as a decimal with NumericFormatting, else shown as its own text.
        /// </summary>
        protected virtual string ConvertToString(object value)
        {
            string result;

            if (value == null)
            {
                result = string.Empty;
            }
            else if (value is string)
            {
                result = (string)value;
            }
            else if (value is DateTime)
            {
                DateTime dateTime = (DateTime)value;
                // A null DateTimeFormatting falls back to the default date and time pattern.
                result = dateTime.ToString(this.DateTimeFormatting);
            }
            else
            {
                try
                {
                    // Convert.ToDecimal also accepts bool, so true becomes 1 and shows as 1.00
                    // with NumericFormatting "0.00". A type that cannot convert throws, and the
                    // catch below uses its own text.
                    decimal decimalValue = Convert.ToDecimal(value);
                    result = decimalValue.ToString(this.NumericFormatting);
                }
                catch
                {
                    result = value.ToString();
                }
            }

            // Handlers of the document's converting event get the original value and the text
            // built so far, and whatever they leave in ConvertedValue is returned.
            if (this.Document != null)
            {
                MergeFieldToStringConvertingEventArgs args = new MergeFieldToStringConvertingEventArgs(this, value, result);
                this.Document.OnMergeFieldToStringConverting(args);
                result = args.ConvertedValue;
            }

            return result;
        }

        protected override DocumentFragment GetResultFragment()
        {
            // With no document, no path or no current item the text stays null, and the result is
            // an empty fragment.
            string valueAsString = null;

            if (this.Document != null &&
                !string.IsNullOrEmpty(this.PropertyPath))
            {
                object currentItem = this.Document.MailMergeDataSource.CurrentItem;
                if (currentItem != null)
                {
                    // The path is looked up as one public instance property name, so a missing
                    // property gives a null value that still passes through ConvertToString and
                    // the event.
                    PropertyInfo currentItemPropertyInfo = currentItem.GetType().GetProperty(this.PropertyPath, BindingFlags.Public | BindingFlags.Instance);
                    object valueObject = currentItemPropertyInfo != null ? currentItemPropertyInfo.GetValue(currentItem, null) : null;
                    valueAsString = this.ConvertToString(valueObject);
                }
            }
            // Only non-empty values are wrapped, so a blank field stays blank. Path City with item
            // value Paris, before text "in " and after text "." gives "in Paris.".
            if (!string.IsNullOrEmpty(valueAsString))
            {
                valueAsString = this.TextBeforeIfNotEmpty + valueAsString + this.TextAfterIfNotEmpty;
            }
            return this.CreateFragmentFromText(valueAsString);
        }

        protected override DocumentFragment GetDisplayNameFragment()
        {
            // A null path gives «», because string.Format writes a null argument as empty text.
            return this.CreateFragmentFromText(string.Format(DisplayNameFragmentFormat, this.PropertyPath));
        }

        public override Field CreateInstance()
        {
            return new MergeField();
        }
    }
}
