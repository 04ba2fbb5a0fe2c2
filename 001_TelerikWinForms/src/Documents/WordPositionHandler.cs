/*
 * Moves a position through the inline boxes that make up one word. The handler holds a child box
 * and steps between siblings, skipping boxes that are not valid positions. CanMoveToNext and
 * CanMoveToPrevious stop it at the word's last and first box. Word edges are decided by
 * IsFirstInlineBoxInWord, which compares neighbouring boxes by formatting-symbol kind, by whether
 * their touching characters are letters or digits, and by box type. Annotation markers are folded
 * into the surrounding text. GetParentHandler hands control upward with the parent pointed at this
 * handler's box.
 */
using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Core;

namespace Telerik.WinForms.Documents
{
    /// <summary>
    /// Represents the position in the document between 2 word units.
    /// </summary>
    public class WordPositionHandler : ContainerPositionHandler
    {
        #region Properties

        internal InlineLayoutBox ChildPosition
        {
            get
            {
                return (InlineLayoutBox)this.childPosition;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="WordPositionHandler"/> class.
        /// </summary>
        /// <param name="box">The box.</param>
        public WordPositionHandler(LayoutBox box)
            : base(box)
        {
            // A box that is not a valid position is replaced by the next valid one. A null child
            // makes both CanMove properties return false.
            if (box != null && !box.IsValidPosition)
            {
                box = DocumentPosition.GetNextValidPosition(box);
            }

            this.childPosition = box;
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets a value indicating whether this instance can move to next.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance can move to next; otherwise, <c>false</c>.
        /// </value>
        public override bool CanMoveToNext
        {
            get
            {
                if (this.childPosition == null)
                {
                    return false;
                }
                return !WordPositionHandler.IsLastInlineBoxInWord((InlineLayoutBox)this.childPosition);
            }
        }

        /// <summary>
        /// Gets a value indicating whether this instance can move to previous.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance can move to previous; otherwise, <c>false</c>.
        /// </value>
        public override bool CanMoveToPrevious
        {
            get
            {
                if (this.childPosition == null)
                {
                    return false;
                }
                return !WordPositionHandler.IsFirstInlineBoxInWord((InlineLayoutBox)this.childPosition);
            }
        }

        #endregion

        #region Methods

        /// <summary>
        /// Decides a word boundary from the nearest non-marker valid box before this one. After a
        /// formatting symbol a new word starts, but a formatting symbol that follows another one
        /// only starts a word if it is a paragraph symbol. Between two text boxes a new word starts
        /// when exactly one of the touching characters is a letter or digit, or, when both match,
        /// when the boxes differ in type. So "foo" then "bar" in same-type boxes stay one word,
        /// while "foo" then "," split. A formatting symbol after text starts a word unless it is a
        /// space.
        /// </summary>
        private static bool IsFirstNonMarkerInlineBoxInWord(InlineLayoutBox inlineLayoutBox)
        {
            InlineLayoutBox previousBox = (InlineLayoutBox)GetPreviousSiblingIgnoringMarkers(inlineLayoutBox);
            if (previousBox == null)
                return true;

            if (previousBox.IsFormattingSymbol)
            {
                if (inlineLayoutBox.IsFormattingSymbol)
                    return (inlineLayoutBox as FormattingSymbolLayoutBox).IsParagraphSymbol;
                else
                    return true;
            }
            if (!inlineLayoutBox.IsFormattingSymbol)
            {
                bool boundaryBetweenLettersAndDigits = false;
                if (previousBox.Text.Length > 0)
                    boundaryBetweenLettersAndDigits = Char.IsLetterOrDigit(previousBox.Text[previousBox.Text.Length - 1]);
                bool currentBoxStartsWithLetterOrDigit = false;
                if (inlineLayoutBox.Text.Length > 0)
                    currentBoxStartsWithLetterOrDigit = Char.IsLetterOrDigit(inlineLayoutBox.Text[0]);

                if (boundaryBetweenLettersAndDigits == currentBoxStartsWithLetterOrDigit)
                    return previousBox.GetType() != inlineLayoutBox.GetType();
                else
                    return true;
            }
            return !(inlineLayoutBox as FormattingSymbolLayoutBox).IsSpace;
        }

        private static bool IsFirstInlineBoxInWord(InlineLayoutBox inlineLayoutBox)
        {
            InlineLayoutBox previousBox = (InlineLayoutBox)inlineLayoutBox.GetPreviousSibling();
            if (previousBox == null)
                return true;

            InlineLayoutBox currentBox = inlineLayoutBox;
            // For a marker box the boundary test runs on the next non-marker box instead; if there
            // is none, the test is skipped.
            if (currentBox is AnnotationMarkerLayoutBox)
                currentBox = (InlineLayoutBox)GetNextSiblingIgnoringMarkers(currentBox);

            if (currentBox != null)
            {
                bool isFirstBox = IsFirstNonMarkerInlineBoxInWord(currentBox);
                if (!isFirstBox)
                    return false;
            }
            // A range end never starts a word, so it stays with the word of the box before it.
            if (inlineLayoutBox.AssociatedInline is AnnotationRangeEnd)
                return false;

            bool encounteredAnnotationRangeStart = false;
            // Walks back over marker boxes. If a range start sits before this box with only
            // markers in between, this box is not a word start, which keeps the start marker in
            // the same word as what follows it.
            while (previousBox != null && previousBox.AssociatedInline is AnnotationMarkerBase)
            {
                if (previousBox.AssociatedInline is AnnotationRangeStart)
                {
                    encounteredAnnotationRangeStart = true;
                    break;
                }
                previousBox = (InlineLayoutBox)DocumentStructureCollection.GetPreviousSibling(previousBox);
            }

            return !encounteredAnnotationRangeStart;
        }

        /// <summary>
        /// A box is the last of its word when it has no next sibling or the next sibling starts a
        /// word; CanMoveToNext relies on this.
        /// </summary>
        private static bool IsLastInlineBoxInWord(InlineLayoutBox inlineLayoutBox)
        {
            InlineLayoutBox nextBox = (InlineLayoutBox)inlineLayoutBox.GetNextSibling();
            if (nextBox == null)
            {
                return true;
            }
            return IsFirstInlineBoxInWord(nextBox);
        }

        /// <summary>
        /// Steps from sibling to sibling, moving on to a valid position each time, until the result
        /// is not an annotation marker or is null.
        /// </summary>
        internal static LayoutBox GetNextSiblingIgnoringMarkers(LayoutBox layoutBox)
        {
            do
            {
                layoutBox = DocumentStructureCollection.GetNextSibling(layoutBox);
                layoutBox = DocumentPosition.GetNextValidPosition(layoutBox);
            }
            while (layoutBox != null && layoutBox is AnnotationMarkerLayoutBox);

            return layoutBox;
        }

        internal static LayoutBox GetPreviousSiblingIgnoringMarkers(LayoutBox layoutBox)
        {
            do
            {
                layoutBox = DocumentStructureCollection.GetPreviousSibling(layoutBox);
                layoutBox = DocumentPosition.GetPreviousValidPosition(layoutBox);
            }
            while (layoutBox != null && layoutBox is AnnotationMarkerLayoutBox);

            return layoutBox;
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns></returns>
        public override PositionHandler Clone()
        {
            // The clone is built from the current child, so it goes through the constructor's
            // valid-position adjustment again.
            WordPositionHandler clone = new WordPositionHandler(childPosition);
            return clone;
        }

        /// <summary>
        /// Moves the position handler to the next.
        /// </summary>
        public override void MoveToNext()
        {
            // Nothing here checks bounds. MoveToFirst and MoveToLast loop on CanMoveToPrevious and
            // CanMoveToNext, so they stop at the word's edges.
            this.childPosition = this.childPosition.GetNextSibling();
            this.childPosition = DocumentPosition.GetNextValidPosition(this.childPosition);
        }

        /// <summary>
        /// Moves the position handler to the previous.
        /// </summary>
        public override void MoveToPrevious()
        {
            this.childPosition = this.childPosition.GetPreviousSibling();
            this.childPosition = DocumentPosition.GetPreviousValidPosition(this.childPosition);
        }

        /// <summary>
        /// Moves the position handler to the first.
        /// </summary>
        public override void MoveToFirst()
        {
            while (CanMoveToPrevious)
            {
                this.MoveToPrevious();
            }
        }

        /// <summary>
        /// Moves the position handler to the last.
        /// </summary>
        public override void MoveToLast()
        {
            while (this.CanMoveToNext)
            {
                this.MoveToNext();
            }
        }

        /// <summary>
        /// Moves the position handler to the last non formatting box.
        /// </summary>
        public void MoveToLastNonFormatting()
        {
            if (this.childPosition == null)
            {
                return;
            }

            this.MoveToLast();
            // Backs over trailing markers and formatting symbols, and then, if it stopped on a
            // content box, steps forward once. This leaves the child on the first formatting box
            // after the content: for "abc" followed by a space symbol, it ends on the space.
            while (this.CanMoveToPrevious && (this.childPosition is AnnotationMarkerLayoutBox || this.childPosition.IsFormattingSymbol))
            {
                this.MoveToPrevious();
            }
            if (!this.childPosition.IsFormattingSymbol)
            {
                this.MoveToNext();
            }
        }

        /// <summary>
        /// Returns the parent handler of the current position handler
        /// </summary>
        public override PositionHandler GetParentHandler()
        {
            PositionHandler parentHandler = null;
            // Builds the handler from the nearest valid parent and, when that handler is a
            // container, points its child at this box so moving up keeps the place. With no valid
            // parent the result is null, which ends PositionHandlerWalker's upward moves.
            LayoutBox parent = this.Box.ValidParent;

            if (parent != null)
            {
                PositionHandler parentPositionHandler = parent.GetPositionHandler();

                if (parentPositionHandler is ContainerPositionHandler)
                {
                    ((ContainerPositionHandler)parentPositionHandler).SetChildPosition(this.Box);
                }

                parentHandler = parentPositionHandler;
            }

            return parentHandler;
        }

        #endregion
    }
}
