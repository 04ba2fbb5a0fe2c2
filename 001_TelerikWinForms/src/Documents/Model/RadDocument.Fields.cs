using System.Collections.Generic;
using System.Linq;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// How fields stand in the document: a field start marker, the content of the field's display
    /// mode (code, result or name) and a field end marker. Inserting, updating and switching the
    /// mode of fields go through here.
    /// </summary>
    public partial class RadDocument
    {
        /// <summary>Inserts the field at the caret: its markers around the fragment of its display mode.</summary>
        internal bool InsertFieldRange(Field field)
        {
            FieldRangeStart start = new FieldRangeStart();
            start.Field = field;
            FieldRangeEnd end = new FieldRangeEnd();
            end.PairWithStart(start);
            field.Document = this;
            field.Update();

            DocumentFragment content = field.GetFragmentByDisplayMode(field.DisplayMode);
            this.BeginStructureChange();
            this.InsertFragmentPublicSubstitute(CreateFieldFragment(start, end, content));
            this.EndStructureChange(true);
            return true;
        }

        /// <summary>
        /// Replaces what stands between a field's markers by the fragment of its display mode;
        /// with update, the field's fragments are built again first.
        /// </summary>
        internal void ReplaceFieldContent(FieldRangeStart fieldStart, bool update)
        {
            if (fieldStart.End == null)
            {
                return;
            }

            this.RemoveFieldContent(fieldStart);
            if (update)
            {
                fieldStart.Field.Document = this.MainDocument ?? this;
                fieldStart.Field.Update();
            }

            this.InsertFieldContent(fieldStart);
        }

        /// <summary>Deletes what stands between a field's markers.</summary>
        internal void RemoveFieldContent(FieldRangeStart fieldStart)
        {
            if (fieldStart.End == null)
            {
                return;
            }

            this.BeginStructureChange();
            DocumentPosition from = new DocumentPosition(this);
            from.MoveToStartOfNextDocumentElement(fieldStart);
            DocumentPosition to = new DocumentPosition(this);
            to.MoveToStartOfDocumentElement(fieldStart.End);
            if (from < to)
            {
                this.Selection.Clear();
                this.Selection.AddSelectionStart(from);
                this.Selection.AddSelectionEnd(to);
                this.DeletePublicSubstitute(false);
            }

            this.EndStructureChange(true);
        }

        /// <summary>Puts the fragment of the field's display mode between its markers.</summary>
        internal void InsertFieldContent(FieldRangeStart fieldStart)
        {
            if (fieldStart.End == null)
            {
                return;
            }

            DocumentFragment content = fieldStart.Field.GetFragmentByDisplayMode(fieldStart.Field.DisplayMode);
            this.BeginStructureChange();
            Paragraph paragraph = fieldStart.Parent as Paragraph;
            if (content != null && paragraph != null && content.EnumerateChildrenOfType<Paragraph>().Count() <= 1)
            {
                // Content of one paragraph goes in right after the start marker; at the caret it
                // would join the span beside a marker.
                Inline previous = fieldStart;
                foreach (Inline inline in content.GetInlines().ToList())
                {
                    Inline copy = (Inline)inline.CreateDeepCopy();
                    paragraph.Inlines.AddAfter(previous, copy);
                    previous = copy;
                }
            }
            else if (content != null && !content.IsEmpty)
            {
                this.CaretPosition.MoveToStartOfNextDocumentElement(fieldStart);
                this.InsertFragmentPublicSubstitute(content.CreateDeepCopy());
            }

            this.EndStructureChange(true);
            this.UpdateGlobalProperties();
        }

        /// <summary>Updates every field of the document (and, with a mode, shows them all in it).</summary>
        internal bool UpdateAllFieldsInternal(FieldDisplayMode? displayMode)
        {
            foreach (FieldRangeStart fieldStart in this.EnumerateChildrenOfType<FieldRangeStart>().ToList())
            {
                if (displayMode != null)
                {
                    fieldStart.Field.DisplayMode = displayMode.Value;
                }

                this.ReplaceFieldContent(fieldStart, true);
            }

            return true;
        }

        /// <summary>Shows every field of the document in the mode.</summary>
        internal void ChangeAllFieldsDisplayModeInternal(FieldDisplayMode displayMode)
        {
            this.FieldsDisplayMode = displayMode;
            foreach (FieldRangeStart fieldStart in this.EnumerateChildrenOfType<FieldRangeStart>().ToList())
            {
                fieldStart.Field.DisplayMode = displayMode;
                this.ReplaceFieldContent(fieldStart, false);
            }
        }

        /// <summary>
        /// The markers around the content as a fragment: inlines when the content is one paragraph,
        /// else paragraphs with the start at the beginning of the first and the end at the end of
        /// the last.
        /// </summary>
        private static DocumentFragment CreateFieldFragment(FieldRangeStart start, FieldRangeEnd end, DocumentFragment content)
        {
            List<Paragraph> paragraphs = content == null ? new List<Paragraph>() : content.EnumerateChildrenOfType<Paragraph>().ToList();
            DocumentFragment fragment = new DocumentFragment();
            if (paragraphs.Count <= 1)
            {
                fragment.Add(start);
                if (content != null)
                {
                    foreach (Inline inline in content.CreateDeepCopy().GetInlines().ToList())
                    {
                        fragment.Add(inline);
                    }
                }

                fragment.Add(end);
                return fragment;
            }

            List<Paragraph> copies = paragraphs.Select(p => (Paragraph)p.CreateDeepCopy()).ToList();
            if (copies[0].Inlines.Count > 0)
            {
                copies[0].Inlines.AddBefore(copies[0].Inlines.First, start);
            }
            else
            {
                copies[0].Inlines.Add(start);
            }
            copies[copies.Count - 1].Inlines.Add(end);
            foreach (Paragraph paragraph in copies)
            {
                fragment.Add(paragraph);
            }

            fragment.IsLastParagraphClosed = false;
            return fragment;
        }
    }
}
