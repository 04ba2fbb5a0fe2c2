/*
 * Splits field code text into tokens on whitespace, honoring double-quoted values and backslash
 * escapes inside them. Tokens are then handed out one at a time with Peek and Read. The array is
 * built once in the constructor and consumed by advancing an index.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    class FieldCodeTokenReader : IFieldCodeTokenReader
    {
        int index;
        FieldCodeToken[] tokens;

        public bool HasNext
        {
            get { return index < tokens.Length; }
        }

        public FieldCodeTokenReader(string fieldCode)
        {
            tokens = GetTokens(fieldCode);
        }

        public static void AddIfNotEmpty(List<FieldCodeToken> tokens, StringBuilder builder)
        {
            if (builder.Length > 0)
            {
                tokens.Add(new FieldCodeToken(builder.ToString()));
            }
        }

        /// <summary>
        /// Returns text tokens only; null input is treated as empty and yields no tokens.
        /// </summary>
        public static FieldCodeToken[] GetTokens(string fieldCode)
        {
            if (fieldCode == null)
            {
                fieldCode = string.Empty;
            }

            List<FieldCodeToken> result = new List<FieldCodeToken>();
            StringBuilder builder = new StringBuilder();
            // State carried between characters: whether a quoted value is open, and whether the
            // previous character was an unconsumed backslash inside quotes.
            bool quotesOpen = false;
            bool escapePending = false;

            for (int i = 0; i < fieldCode.Length; i++)
            {
                // Inside quotes, a backslash escapes the next character unless it was itself
                // escaped, so an escaped backslash followed by a quote does not escape the quote.
                bool isPrecedingSpace = i == 0 || Char.IsWhiteSpace(fieldCode[i - 1]);
                bool isEscaped = escapePending;
                escapePending = false;
                if (quotesOpen)
                {
                    // The escaping backslash is dropped and the next character is kept literally:
                    // inside quotes a\"b yields a"b, C:\\x yields C:\x, and a\b yields ab.
                    if (fieldCode[i] == BACKSLASH)
                    {
                        if (isEscaped)
                        {
                            builder.Append(fieldCode[i]);
                        }
                        else
                        {
                            escapePending = true;
                        }
                    }
                    else if (fieldCode[i] == QUOTE && !isEscaped)
                    {
                        // Closing the quote ends the token even without a following space, so
                        // "ab"cd yields ab and cd; an empty pair of quotes adds nothing.
                        quotesOpen = false;
                        AddIfNotEmpty(result, builder);
                        builder.Clear();
                    }
                    else
                    {
                        builder.Append(fieldCode[i]);
                    }
                }
                else if (isPrecedingSpace && (fieldCode[i] == QUOTE))
                {
                    quotesOpen = true;
                }
                else if (Char.IsWhiteSpace(fieldCode[i]))
                {
                    // A run of whitespace causes one split, since only the first whitespace after
                    // a non-space character flushes the buffer.
                    if (!isPrecedingSpace)
                    {
                        AddIfNotEmpty(result, builder);
                        builder.Clear();
                    }
                }
                else
                {
                    builder.Append(fieldCode[i]);
                }
            }

            // Flushes the last token; an unterminated quoted value is also emitted here with
            // whatever was collected.
            if (builder.Length > 0)
            {
                result.Add(new FieldCodeToken(builder.ToString()));
            }

            return result.ToArray();
        }

        public FieldCodeToken Read()
        {
            // Read and Peek return null past the end instead of throwing; the parser checks
            // HasNext first.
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
