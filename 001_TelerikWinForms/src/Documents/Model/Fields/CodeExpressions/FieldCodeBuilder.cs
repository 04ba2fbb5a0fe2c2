/*
 * Builds field code for one field type step by step. A FieldCodeExpression is created with the
 * type node, callers then set an argument and add switches, and the result is read as a string or
 * as inlines. Reset discards everything but the type, and RebuildFromCode replaces the whole
 * expression with one parsed from existing code.
 */
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public class FieldCodeBuilder
    {
        /// <summary>
        /// Kept so Reset can recreate the type node after earlier content is discarded.
        /// </summary>
        private string fieldType;
        private FieldCodeExpression fieldCodeExpression;

        public FieldCodeBuilder(string fieldType)
        {
            this.fieldType = fieldType;
            this.Reset();
        }

        public string GetResultCode()
        {
            string result = this.fieldCodeExpression.GetCodeExpressionString();
            return result;
        }

        public void Reset()
        {
            this.fieldCodeExpression = new FieldCodeExpression();
            this.fieldCodeExpression.FieldTypeNode = new FieldTypeNode(this.fieldType);
        }

        public IEnumerable<Inline> GetCodeExpressionFragment()
        {
            return this.fieldCodeExpression.GetCodeExpressionFragment();
        }

        public void RebuildFromCode(string fieldCode)
        {
            FieldCodeParser codeParser = new FieldCodeParser();
            // The parsed code supplies its own type name, so the type given to the constructor is
            // not used here; a later Reset returns to it.
            codeParser.TryParse(fieldCode, out fieldCodeExpression);
        }

        public void AddSwitch(string switchCharacters)
        {
            // Adds a bare switch with no argument; duplicates are not checked, so calling twice
            // writes the switch twice.
            this.fieldCodeExpression.SwitchNodes.Add(new FieldSwitchNode(switchCharacters));
        }

        public void AddSwitch(string switchCharacters, FieldProperty prop)
        {
            FieldSwitchNode node;

            // A nested field is always added as a node. A plain property with a null or empty
            // value adds no switch at all, since FieldArgumentNode refuses empty text.
            if (prop.IsNestedField)
            {
                node = new FieldSwitchNode(switchCharacters);
                node.FieldArgumentNode = new NestedFieldArgumentNode(prop.Field);
            }
            else
            {
                string value = prop.GetValue();
                if (string.IsNullOrEmpty(value))
                {
                    return;
                }

                node = new FieldSwitchNode(switchCharacters);
                node.FieldArgumentNode = new FieldArgumentNode(value);
            }

            this.fieldCodeExpression.SwitchNodes.Add(node);
        }

        public void SetFieldArgument(FieldProperty prop)
        {
            if (prop.IsNestedField)
            {
                fieldCodeExpression.FieldArgumentNode = new NestedFieldArgumentNode(prop.Field);
            }
            else
            {
                string value = prop.GetValue();
                if (string.IsNullOrEmpty(value))
                {
                    // Clearing rather than skipping removes any argument set earlier, so the code
                    // is written without one.
                    fieldCodeExpression.FieldArgumentNode = null;
                }
                else
                {
                    fieldCodeExpression.FieldArgumentNode = new FieldArgumentNode(value);
                }
            }
        }
    }
}
