/*
 * Turns a stream of tokens into a FieldCodeExpression, reading either from a plain string or from
 * a document fragment that may contain nested fields. The first token becomes the field type. Each
 * later token is either a switch, which starts a new switch node, or an argument, attached
 * according to the node read just before it. Switch recognition depends only on the token's text
 * shape, using a static set of allowed punctuation characters.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Fields.CodeExpressions
{
    public class FieldCodeParser
    {
        /// <summary>
        /// Punctuation allowed as the first character after the backslash besides letters; filled
        /// in the static constructor.
        /// </summary>
        static readonly HashSet<char> SpecialFieldSwitchCharacters;

        public FieldCodeParser()
        {
        }

        public bool TryParse(string fieldCode, out FieldCodeExpression fieldCodeExpression)
        {
            FieldCodeTokenReader tokensReader = new FieldCodeTokenReader(fieldCode);
            return TryParse(tokensReader, out fieldCodeExpression);
        }

        public bool TryParse(DocumentFragment fragment, out FieldCodeExpression fieldCodeExpression)
        {
            FieldFragmentTokenReader tokensReader = new FieldFragmentTokenReader(fragment);
            return TryParse(tokensReader, out fieldCodeExpression);
        }

        bool TryParse(IFieldCodeTokenReader tokensReader, out FieldCodeExpression fieldCodeExpression)
        {
            // With no tokens at all, for example for empty or whitespace-only code, parsing fails
            // and the output is null.
            if (!tokensReader.HasNext)
            {
                fieldCodeExpression = null;
                return false;
            }

            fieldCodeExpression = new FieldCodeExpression();
            fieldCodeExpression.FieldTypeNode = new FieldTypeNode(tokensReader.Read().Text);

            // Tracks the node the next argument relates to: the expression itself, the last
            // switch, or the last argument read.
            IFieldCodeExpressionNode currentNode = fieldCodeExpression;

            while (tokensReader.HasNext)
            {
                FieldCodeToken currentToken = tokensReader.Peek();
                if (IsSwitchToken(currentToken))
                {
                    FieldSwitchNode switchNode = new FieldSwitchNode(currentToken.Text);
                    fieldCodeExpression.SwitchNodes.Add(switchNode);
                    currentNode = switchNode;
                }
                else
                {
                    IFieldArgumentNode argumentNode = GetArgimentNodeFromToken(currentToken);
                    // An argument after the type or after a switch goes to that node. A second
                    // text argument in a row finds the previous argument as current and lands on
                    // the expression's argument instead, replacing it: X a b ends with b as the
                    // field argument, and X \s a b gives the switch a and the field b.
                    FieldNodeWithArgumentBase currentNodeWithArgument = currentNode as FieldNodeWithArgumentBase;
                    if (currentNodeWithArgument != null)
                    {
                        currentNodeWithArgument.FieldArgumentNode = argumentNode;
                    }
                    else
                    {
                        fieldCodeExpression.FieldArgumentNode = argumentNode;
                    }

                    currentNode = argumentNode;
                }

                // Peek is used above so the token is consumed only here, after it has been
                // handled.
                tokensReader.Read();
            }

            return true;
        }

        IFieldArgumentNode GetArgimentNodeFromToken(FieldCodeToken currentToken)
        {
            switch (currentToken.Type)
            {
                case FieldCodeTokenType.Text:
                    return new FieldArgumentNode(currentToken.Text);
                case FieldCodeTokenType.Field:
                    NestedFieldArgumentNode result = new NestedFieldArgumentNode(currentToken.Field);
                    return result;
                default:
                    // FieldCodeToken's constructors set only Text or Field, so tokens from the
                    // shown readers never reach this branch.
                    throw new ArgumentException("Unknown token type: " + currentToken.Type);
            }
        }

        static bool IsSwitchToken(FieldCodeToken token)
        {
            if (token.Type != FieldCodeTokenType.Text)
            {
                return false;
            }

            string text = token.Text;
            // A switch is a backslash plus one or two characters, so its text is 2 or 3 long, and
            // nested-field tokens never qualify: \@ and \h pass, \ab passes, \a1 fails on its
            // second character.
            if (text.Length < 2 || text.Length > 3)
            {
                return false;
            }

            if (text[0] != '\\')
            {
                return false;
            }

            return IsFieldSwitchCharacter(text.Substring(1));
        }

        static bool IsFieldSwitchCharacter(string s)
        {
            if (string.IsNullOrEmpty(s) || s.Length > 2)
            {
                return false;
            }

            // Lower-casing makes \H and \h both valid. The first character may be a letter or one
            // of the special marks, the second only a letter, so \#x passes but \x# does not.
            s = s.ToLower();
            char ch0 = s[0];
            if (ch0 < 'a' || ch0 > 'z')
            {
                if (!SpecialFieldSwitchCharacters.Contains(ch0))
                {
                    return false;
                }
            }

            if (s.Length == 2)
            {
                char ch1 = s[1];
                if (ch1 < 'a' || ch1 > 'z')
                {
                    return false;
                }
            }

            return true;
        }

        static FieldCodeParser()
        {
            HashSet<char> specialSwitchChars = new HashSet<char>();
            specialSwitchChars.Add('@');
            specialSwitchChars.Add('#');
            specialSwitchChars.Add('*');
            specialSwitchChars.Add('!');

            SpecialFieldSwitchCharacters = specialSwitchChars;
        }

    }
}
