/*
 * Maps field type names to creators and turns field code, given as a string or a document
 * fragment, into a configured field object. A static table holds the creators, keyed by
 * upper-cased type name; it is filled with the built-in types when the class is first used, and
 * callers can add or replace entries later. To create a field, the code is parsed with
 * FieldCodeParser and the parsed type name is looked up in the table. The new field then reads its
 * properties from the parsed expression. Parsing nested fields calls back into this factory, so
 * registrations also apply to fields inside other fields.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model
{
    public static class CodeBasedFieldFactory
    {
        /// <summary>
        /// Keys are always upper-cased, as FieldTypeNode upper-cases parsed type names, so lookup
        /// ignores case: mergefield and MERGEFIELD find the same creator.
        /// </summary>
        static readonly Dictionary<string, Func<CodeBasedField>> fieldTypeCreators;

        static CodeBasedFieldFactory()
        {
            fieldTypeCreators = new Dictionary<string, Func<CodeBasedField>>();
            RegisterFieldType(DateField.FieldType, () => new DateField());
            RegisterFieldType(PageField.FieldType, () => new PageField());
            RegisterFieldType(MergeField.FieldType, () => new MergeField());
            RegisterFieldType(IncludePictureField.FieldType, () => new IncludePictureField());
            RegisterFieldType(DocumentVariableField.FieldType, () => new DocumentVariableField());
            RegisterFieldType(SequentialField.FieldType, () => new SequentialField());
            RegisterFieldType(StyleReferenceField.FieldType, () => new StyleReferenceField());
            RegisterFieldType(ReferenceField.FieldType, () => new ReferenceField());
            RegisterFieldType(PageReferenceField.FieldType, () => new PageReferenceField());
            RegisterFieldType(HyperlinkField.FieldType, () => new HyperlinkField());
            RegisterFieldType(TCField.FieldType, () => new TCField());
            RegisterFieldType(TableOfContentsField.FieldType, () => new TableOfContentsField());
            RegisterFieldType(NumPagesField.FieldType, () => new NumPagesField());
            RegisterFieldType(AuthorField.FieldType, () => new AuthorField());
            RegisterFieldType(CitationField.FieldType, () => new CitationField());
            RegisterFieldType(BibliographyField.FieldType, () => new BibliographyField());
        }

        public static void RegisterFieldType(string fieldType, Func<CodeBasedField> createFieldFunc)
        {
            // Indexer assignment, so registering a name twice keeps the last creator instead of
            // throwing.
            fieldTypeCreators[fieldType.ToUpper()] = createFieldFunc;
        }

        public static void RegisterFieldType(CodeBasedField field)
        {
            Guard.ThrowExceptionIfNull(field, "field");
            // Each creation asks the registered instance for a new instance, so the instance
            // passed in serves only as a prototype and is never returned itself.
            RegisterFieldType(field.FieldTypeName, () => (CodeBasedField)field.CreateInstance());
        }

        public static CodeBasedField CreateFromFieldCode(string fieldCode)
        {
            // The whole string becomes one span, which the fragment tokenizer splits into tokens;
            // a leading or trailing brace, if present, is stripped there.
            DocumentFragment fragment = DocumentFragment.CreateFromInline(new Span(fieldCode));
            return CreateFromFieldFragment(fragment);
        }

        public static CodeBasedField CreateFromFieldFragment(DocumentFragment documentFragment)
        {
            return CreateFromFieldFragment(documentFragment, null);
        }

        internal static CodeBasedField CreateFromFieldFragment(DocumentFragment documentFragment, CodeBasedField oldField)
        {
            FieldCodeParser parser = new FieldCodeParser();
            FieldCodeExpression fieldCodeExpression;
            Func<CodeBasedField> createFieldFunc;
            if (parser.TryParse(documentFragment, out fieldCodeExpression) &&
                fieldTypeCreators.TryGetValue(fieldCodeExpression.FieldTypeNode.Text, out createFieldFunc))
            {
                CodeBasedField newField = createFieldFunc();
                // On update the existing field object is kept if it opts in and the code still
                // names the same runtime type; otherwise the freshly created field replaces it. In
                // both cases the parsed properties are copied onto the result next.
                if (oldField != null && oldField.PreserveFieldOnUpdate && oldField.GetType() == newField.GetType())
                {
                    newField = oldField;
                }

                newField.CopyPropertiesFrom(fieldCodeExpression);
                return newField;
            }

            // Null when the fragment yields no tokens or its type name has no registered creator.
            return null;
        } 
    }
}
