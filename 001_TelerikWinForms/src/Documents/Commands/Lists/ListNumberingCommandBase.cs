/*
 * Shared base for the list numbering commands: it finds the list at the caret and offers two
 * opposite operations on the document's lists. RestartNumbering moves the caret paragraph and the
 * paragraphs after it into a new list, while ContinueNumbering moves a whole list into the closest
 * earlier list, preferring one with an equal style. Both find the caret paragraph's list through
 * its ListId in the document's ListManager, and both set each moved paragraph's ListId to the
 * target list and keep its level. The derived commands call them between BeginUpdate and
 * BeginStructureChange pairs and use each one as the other's undo.
 */
using System.Linq;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.Documents.Layout;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Commands.Lists
{
    internal abstract class ListNumberingCommandBase<TContext> : UndoableDocumentCommandBase<TContext> where TContext : ListNumberingCommandContext
    {
        protected override bool CanExecuteOverride(TContext context)
        {
            DocumentList currentList = this.GetCurrentList(context);

            if (currentList == null)
            {
                return false;
            }
            return base.CanExecuteOverride(context);
        }

        /// <summary>
        /// Nothing is saved here; each derived command stores what its undo needs in the context
        /// during ExecuteOverride.
        /// </summary>
        protected override void PreserveStateBeforeExecute(TContext context)
        {
        }

        /// <summary>
        /// Splits off the caret paragraph and every later paragraph of its list into a new list
        /// with a copy of the given style, or else of the list's, so numbering starts again there.
        /// </summary>
        protected void RestartNumbering(RadDocument document, ListStyle style = null)
        {
            Paragraph currentParagraph = document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;

            DocumentList currentList = document.ListManager.GetDocumentListById(currentParagraph.ListId);

            // A new ListStyle is built from the given style, or else from the current list's
            // actual style, and its StyleLink and NumStyleLink are cleared.
            ListStyle listStyle = new ListStyle(style ?? currentList.ActualStyle);
            listStyle.StyleLink = null;
            listStyle.NumStyleLink = null;

            DocumentList newDocumentList = new DocumentList(listStyle, document);
            // The paragraphs from the caret paragraph to the end of the old list are taken out of
            // it and then attached to the new list at their own levels.
            List<Paragraph> paragraphs = currentList.ExtractParagraphsToEndOfList(currentParagraph);

            foreach (var paragraph in paragraphs)
            {
                paragraph.ListId = newDocumentList.ID;
                newDocumentList.AddParagraphInternal(paragraph, paragraph.ListLevel);
            }
        }

        protected void ContinueNumbering(RadDocument document)
        {
            Paragraph currentParagraph = document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;

            DocumentList currentList = document.ListManager.GetDocumentListById(currentParagraph.ListId);

            Paragraph paragraphToListenTo = null;
            List<Paragraph> listsWithDifferentStyle = new List<Paragraph>();
            
            List<DocumentList> allLists = document.ListManager.GetAllDocumentLists().ToList();

            // Lists are scanned from last to first in ListManager order; the first one, other than
            // the caret list, that has a paragraph before the caret paragraph and an equal Style
            // is chosen and the scan stops.
            for (int i = allLists.Count - 1; i >= 0; i--)
            {
                if (allLists[i] != currentList)
                {
                    Paragraph paragraph = allLists[i].GetParagraphBefore(currentParagraph);

                    if (paragraph != null)
                    {
                        if (allLists[i].Style.Equals(currentList.Style))
                        {
                            paragraphToListenTo = paragraph;
                            break;
                        }
                        else
                        {
                            // A list with a different style that still has a paragraph before the
                            // caret paragraph is kept as a fallback.
                            listsWithDifferentStyle.Add(paragraph);
                        }
                    }
                }
            }

            if (paragraphToListenTo == null)
            {
                if (listsWithDifferentStyle.Count == 0)
                {
                    // With no earlier list of any style nothing is moved, and the caret list keeps
                    // its own numbering.
                    return;
                }

                // Without an equal-style match the fallback paragraphs are sorted by document
                // position and the last one, the closest before the caret paragraph, picks the
                // target list; for example, fallbacks at the 3rd and 7th paragraph of the document
                // give the list owning the 7th.
                listsWithDifferentStyle.Sort(TableOfContentsField.CompareParagraphsByPositionInDocument);

                paragraphToListenTo = listsWithDifferentStyle.Last();
            }

            DocumentList newList = document.ListManager.GetDocumentListById(paragraphToListenTo.ListId);

            // The whole current list, from its first paragraph on, moves into the target list.
            List<Paragraph> paragraphs = currentList.ExtractParagraphsToEndOfList(currentList.FirstParagraph);

            foreach (var paragraph in paragraphs)
            {
                paragraph.ListId = newList.ID;
                newList.AddParagraphInternal(paragraph, paragraph.ListLevel);
            }
        }

        protected DocumentList GetCurrentList(ListNumberingCommandContext context)
        {
            ParagraphLayoutBox currentParagraph = context.Document.CaretPosition.GetCurrentParagraphBox();
            // A missing paragraph box, or a paragraph outside any list, yields null, which makes
            // CanExecuteOverride return false.
            if (currentParagraph == null)
            {
                return null;
            }

            Paragraph paragraph = currentParagraph.AssociatedParagraph;

            if (!paragraph.IsInList)
            {
                return null;
            }

            DocumentList currentList = context.Document.ListManager.GetDocumentListById(paragraph.ListId);

            return currentList;
        }
    }

}
