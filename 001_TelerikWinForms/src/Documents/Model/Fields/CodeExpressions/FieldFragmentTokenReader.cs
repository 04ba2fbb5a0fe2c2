/*
 * Tokenizes a document fragment holding field code, possibly interleaved with nested fields. Text
 * of consecutive spans is joined first and then split by FieldCodeTokenReader, so a word spread
 * over several spans still becomes one token. Each nested field becomes a single Field token.
 * Fields shown as code are rebuilt through CodeBasedFieldFactory from their inner inlines, while
 * other fields are passed on unchanged. Tokens are produced once in the constructor and read with
 * Peek and Read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    class FieldFragmentTokenReader : IFieldCodeTokenReader
    {
        int index;
        FieldCodeToken[] tokens;

        public bool HasNext
        {
            get { return index < tokens.Length; }
        }

        public FieldFragmentTokenReader(DocumentFragment fragment)
        {
            tokens = GetTokens(fragment);
        }

        public static void AddIfNotEmpty(List<string> tokens, StringBuilder builder)
        {
            if (builder.Length > 0)
            {
                tokens.Add(builder.ToString());
            }
        }

        static FieldCodeToken[] GetTokens(DocumentFragment fragment)
        {
            StringBuilder fieldCodeBuilder = new StringBuilder();
            Inline[] inlines = fragment.GetInlines().ToArray();
            List<FieldCodeToken> result = new List<FieldCodeToken>();

            for (int i = 0; i < inlines.Length; i++)
            {
                Span span = inlines[i] as Span;
                FieldRangeStart start = inlines[i] as FieldRangeStart;
                if (span != null)
                {
                    string spanText = span.Text;
                    // Braces are stripped only from a span that is the first or last inline, so a
                    // fragment from FieldCodeExpression.GetCodeExpressionFragment reads back
                    // without them; braces elsewhere stay in the text.
                    if (i == 0 && spanText.StartsWith("{"))
                    {
                        spanText = spanText.Substring(1, spanText.Length - 1);
                    }
                    if (i == inlines.Length - 1 && spanText.EndsWith("}"))
                    {
                        spanText = spanText.Substring(0, spanText.Length - 1);
                    }
                    fieldCodeBuilder.Append(spanText);
                }
                else if (start != null)
                {
                    // Pending text is tokenized before the nested field so tokens keep document
                    // order; text touching the field, as in abc followed directly by a field,
                    // still ends as its own token.
                    if (fieldCodeBuilder.Length > 0)
                    {
                        result.AddRange(FieldCodeTokenReader.GetTokens(fieldCodeBuilder.ToString()));
                        fieldCodeBuilder.Clear();
                    }

                    Inline endField = start.End;
                    DocumentFragment nestedFieldFragment = new DocumentFragment();
                    // Collects the inlines between the start and its matching end. The end itself
                    // is not added; the for loop's increment steps past it. If no end is found,
                    // collection runs to the last inline.
                    i++;
                    while (i < inlines.Length && inlines[i] != endField)
                    {
                        nestedFieldFragment.Add(inlines[i]);
                        i++;
                    }

                    // A field in code mode is parsed again from its inner inlines, which recurses
                    // through this reader for deeper nesting; if its type is not registered, the
                    // factory returns null and the field adds no token.
                    if (start.Field.DisplayMode == FieldDisplayMode.Code)
                    {
                        CodeBasedField nestedCodeBasedField = CodeBasedFieldFactory.CreateFromFieldFragment(nestedFieldFragment);

                        if (nestedCodeBasedField != null)
                        {
                            FieldCodeToken token = new FieldCodeToken(nestedCodeBasedField);
                            result.Add(token);
                        }
                    }
                    else
                    {
                        FieldCodeToken resultToken = new FieldCodeToken(start.Field);
                        result.Add(resultToken);
                    }
                }
            }

            // Text after the last nested field, or the whole code when there are none, is
            // tokenized here.
            if (fieldCodeBuilder.Length > 0)
            {
                result.AddRange(FieldCodeTokenReader.GetTokens(fieldCodeBuilder.ToString()));
            }

            return result.ToArray();
        }

        public FieldCodeToken Read()
        {
            if (index == tokens.Length)
            {
                return null;
            }

            return tokens[index++];
        }

        public FieldCodeToken Peek()
        {
            if (index == tokens.Length)
            {
                return null;
            }

            return tokens[index];
        }

        public static readonly char QUOTE = '"';
        public static readonly char BACKSLASH = '\\';
        public static readonly char SPACE = ' ';
    }
}
