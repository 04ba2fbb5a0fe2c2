/*
 * Moves through a paragraph word by word. childPosition holds an inline box. Each move asks
 * GetChildPositionHandler for a WordPositionHandler around that box, reads the handler's
 * ChildPosition at its first or last box, and steps to the nearest valid sibling beyond it. When
 * childPosition is null, GetChildPositionHandler falls back to MoveToFirst or MoveToLast, so these
 * lookups can move the handler itself.
 */
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
    public class ParagraphPositionHandler : ContainerPositionHandler
    {
        public ParagraphPositionHandler(LayoutBox box)
            : base(box)
        {

        }

        /// <summary>
        /// True when a valid position exists after the last box of the current word, so false at
        /// the paragraph's last word.
        /// </summary>
        public override bool CanMoveToNext
        {
            get
            {
                if (this.childPosition == null)
                    return false;


                InlineLayoutBox lastInlineForCurrentWord = this.FindLastBoxForWord();
                return DocumentPosition.GetNextValidPosition(DocumentStructureCollection.GetNextSibling(lastInlineForCurrentWord)) != null;
            }
        }

        public override bool CanMoveToPrevious
        {
            get
            {
                if (this.childPosition == null)
                    return false;


                InlineLayoutBox firstInlineForCurrentWord = this.FindFirstBoxForWord();
                return DocumentPosition.GetPreviousValidPosition(DocumentStructureCollection.GetPreviousSibling(firstInlineForCurrentWord)) != null;
            }
        }

        /// <summary>
        /// The first box of the current word, or null when the paragraph has no valid child;
        /// FindLastBoxForWord is the mirror for the last box.
        /// </summary>
        InlineLayoutBox FindFirstBoxForWord()
        {
            var wordHandler = (WordPositionHandler)GetChildPositionHandler(true);
            InlineLayoutBox result = null;

            if (wordHandler != null)
            {
                result = wordHandler.ChildPosition;
            }

            return result;
        }

        InlineLayoutBox FindLastBoxForWord()
        {
            var wordHandler = (WordPositionHandler)GetChildPositionHandler(false);
            InlineLayoutBox result = null;

            if (wordHandler != null)
            {
                result = wordHandler.ChildPosition;
            }

            return result;
        }

        /// <summary>
        /// The new child position is the first valid box after the current word's last box, or null
        /// when none follows.
        /// </summary>
        public override void MoveToNext()
        {
            InlineLayoutBox inlineBox = this.FindLastBoxForWord();
            
            this.childPosition = DocumentPosition.GetNextValidPosition(DocumentStructureCollection.GetNextSibling(inlineBox));
        }

        /// <summary>
        /// Lands on the valid box just before the current word's first box, not on the first box of
        /// the word that box belongs to; null when there is none.
        /// </summary>
        public override void MoveToPrevious()
        {
            InlineLayoutBox inlineBox = this.FindFirstBoxForWord();
            this.childPosition = DocumentPosition.GetPreviousValidPosition(DocumentStructureCollection.GetPreviousSibling(inlineBox));
        }

        public override void MoveToFirst()
        {
            this.childPosition = DocumentStructureCollection.GetFirstChild(this.Box);
            this.childPosition = DocumentPosition.GetNextValidPosition(this.childPosition);
        }

        /// <summary>
        /// The third step moves from the last valid box back to the first box of its word, so the
        /// handler rests on the last word's first box, or on null when the paragraph has no valid
        /// child.
        /// </summary>
        public override void MoveToLast()
        {
            this.childPosition = DocumentStructureCollection.GetLastChild(this.Box);
            this.childPosition = DocumentPosition.GetPreviousValidPosition(this.childPosition);
            this.childPosition = FindFirstBoxForWord();
        }

        /// <summary>
        /// Unlike the base version, a WordPositionHandler is built directly around childPosition
        /// and is moved to its first or last box in both cases.
        /// </summary>
        public override PositionHandler GetChildPositionHandler(bool first)
        {
            if (this.childPosition != null)
            {
                WordPositionHandler clone = new WordPositionHandler(this.childPosition);
                if (clone != null)
                {
                    if (first)
                    {
                        clone.MoveToFirst();
                    }
                    else
                    {
                        clone.MoveToLast();
                    }
                }
                return clone;
            }

            if (first)
            {
                this.MoveToFirst();
                if (this.childPosition != null)
                {
                    return new WordPositionHandler(this.childPosition);
                }
            }
            else
            {
                // MoveToLast already lands on the last word's first box; the word handler is then
                // moved to that word's last box.
                this.MoveToLast();
                if (this.childPosition != null)
                {
                    var result = new WordPositionHandler(this.childPosition);
                    result.MoveToLast();
                    return result;
                }
            }
            return null;
        }
    }
}
