using System;
using System.Collections.Generic;
using System.Text;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.TextSearch;

namespace Telerik.WinForms.Documents.Model.Code
{
    /// <summary>
    /// A kind of code token (keyword, comment, string literal ...). Types are equal when their
    /// names are.
    /// </summary>
    public class ClassificationType : IEquatable<ClassificationType>
    {
        public ClassificationType(string name)
        {
            Telerik.WinForms.Documents.Utils.Guard.ThrowExceptionIfNullOrEmpty(name, "name");
            this.Name = name;
        }

        public string Name { get; private set; }

        public bool Equals(ClassificationType other)
        {
            return other != null && other.Name == this.Name;
        }

        public override bool Equals(object obj)
        {
            return this.Equals(obj as ClassificationType);
        }

        public override int GetHashCode()
        {
            return this.Name.GetHashCode();
        }

        public override string ToString()
        {
            return this.Name;
        }
    }

    /// <summary>
    /// The classification types of the built-in taggers. Their names become the names of the
    /// character styles applied to the tokens.
    /// </summary>
    public static class ClassificationTypes
    {
        public static readonly ClassificationType Keyword = new ClassificationType("Keyword");
        public static readonly ClassificationType PreprocessorKeyword = new ClassificationType("PreprocessorKeyword");
        public static readonly ClassificationType Comment = new ClassificationType("Comment");
        public static readonly ClassificationType StringLiteral = new ClassificationType("StringLiteral");
        public static readonly ClassificationType Method = new ClassificationType("Method");
        public static readonly ClassificationType Variable = new ClassificationType("Variable");
        public static readonly ClassificationType Attributes = new ClassificationType("Attributes");
        public static readonly ClassificationType Data = new ClassificationType("Data");
        public static readonly ClassificationType Identifier = new ClassificationType("Identifier");
        public static readonly ClassificationType NumberLiteral = new ClassificationType("NumberLiteral");
        public static readonly ClassificationType Operator = new ClassificationType("Operator");
        public static readonly ClassificationType Character = new ClassificationType("Character");
    }

    /// <summary>The tag a tagger attaches to a range: its classification type.</summary>
    public class ClassificationTag
    {
        public ClassificationTag(ClassificationType classificationType)
        {
            Telerik.WinForms.Documents.Utils.Guard.ThrowExceptionIfNull(classificationType, "classificationType");
            this.ClassificationType = classificationType;
        }

        public ClassificationType ClassificationType { get; private set; }
    }

    /// <summary>A range of the document between two positions with the tag a tagger gave it.</summary>
    public class TaggedTextRange<T> where T : ClassificationTag
    {
        public TaggedTextRange(DocumentPosition start, DocumentPosition end, T tag)
        {
            this.Start = start;
            this.End = end;
            this.Tag = tag;
        }

        public DocumentPosition Start { get; private set; }

        public DocumentPosition End { get; private set; }

        public T Tag { get; private set; }
    }

    /// <summary>
    /// Key of the code formatter's style table: a classification type with a language; a null
    /// language stands for "any language".
    /// </summary>
    internal struct CodeAndTypeKey : IEquatable<CodeAndTypeKey>
    {
        private readonly ClassificationType type;
        private readonly CodeLanguage language;

        public CodeAndTypeKey(ClassificationType type, CodeLanguage language)
        {
            this.type = type;
            this.language = language;
        }

        public bool Equals(CodeAndTypeKey other)
        {
            return object.Equals(this.type, other.type) && object.Equals(this.language, other.language);
        }

        public override bool Equals(object obj)
        {
            return obj is CodeAndTypeKey && this.Equals((CodeAndTypeKey)obj);
        }

        public override int GetHashCode()
        {
            return ((this.type == null ? 0 : this.type.GetHashCode()) * 397) ^ (this.language == null ? 0 : this.language.GetHashCode());
        }
    }

    /// <summary>
    /// The plain text of a laid-out document with the span box and offset of every character, so
    /// that offsets found in the text can be turned back into document positions. Paragraph ends
    /// and line breaks read as '\n', tabs as '\t', other formatting symbols as a space.
    /// </summary>
    internal class CodeTextMap
    {
        private readonly RadDocument document;
        private readonly List<Tuple<SpanLayoutBox, int>> positions = new List<Tuple<SpanLayoutBox, int>>();

        public CodeTextMap(RadDocument document)
        {
            this.document = document;
            document.EnsureDocumentMeasuredAndArranged();
            DocumentPosition first = new DocumentPosition(document);
            first.MoveToFirstPositionInDocument();
            StringBuilder text = new StringBuilder();
            for (SpanLayoutBox box = first.GetCurrentSpanBox(); box != null; box = DocumentTextMap.NextSpanBox(box))
            {
                FormattingSymbolLayoutBox symbol = box as FormattingSymbolLayoutBox;
                if (symbol != null)
                {
                    switch (symbol.FormattingSymbol)
                    {
                        case FormattingSymbols.Enter:
                        case FormattingSymbols.LineBreak:
                        case FormattingSymbols.PageBreak:
                            text.Append('\n');
                            break;
                        case FormattingSymbols.Tab:
                            text.Append('\t');
                            break;
                        default:
                            text.Append(' ');
                            break;
                    }

                    this.positions.Add(Tuple.Create(box, 0));
                    continue;
                }

                string boxText = box.Text;
                for (int i = 0; i < boxText.Length; i++)
                {
                    text.Append(boxText[i]);
                    this.positions.Add(Tuple.Create(box, i));
                }
            }

            this.Text = text.ToString();
        }

        public string Text { get; private set; }

        /// <summary>The range covering length characters from index.</summary>
        public TaggedTextRange<ClassificationTag> CreateRange(int index, int length, ClassificationType type)
        {
            Tuple<SpanLayoutBox, int> startChar = this.positions[index];
            Tuple<SpanLayoutBox, int> lastChar = this.positions[index + length - 1];
            DocumentPosition start = new DocumentPosition(this.document);
            start.MoveToInline(startChar.Item1, startChar.Item2);
            DocumentPosition end = new DocumentPosition(this.document);
            end.MoveToInline(lastChar.Item1, lastChar.Item2 + 1);

            // The positions are kept as box indexes: the formatter restores them after earlier
            // ranges were styled (which rebuilds the boxes).
            start.AnchorToCurrentBoxIndex();
            end.AnchorToCurrentBoxIndex();
            return new TaggedTextRange<ClassificationTag>(start, end, new ClassificationTag(type));
        }
    }
}
