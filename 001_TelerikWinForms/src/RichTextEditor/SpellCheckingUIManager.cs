/*
 * Backs the spell-checking dialog: it finds misspelled words in the rich text box's document,
 * selects them, and ignores, learns or replaces them. Proofing managers are built fresh for each
 * search from the box's document, spell checker and ignored-word list. Replacement goes through
 * the current selection, since ChangeWord inserts a span at whatever is selected, so
 * MoveToNextError and ChangeAll set the selection before it is used. The passedThroughEnd flag
 * lets the search wrap to the document start once per manager instance.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.Selection;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.Documents.UI.Extensibility.SpellChecking;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.RichTextEditor
{
    public class SpellCheckingUIManager
    {
        private readonly RadRichTextBox radRichTextBox;
        /// <summary>
        /// Set when a search wraps to the document start and never cleared here. After one wrap, a
        /// further miss returns null without wrapping again.
        /// </summary>
        private bool passedThroughEnd;

        public SpellCheckingUIManager(RadRichTextBox radRichTextBox)
        {
            this.radRichTextBox = radRichTextBox;
            this.passedThroughEnd = false;
        }

        public void IgnoreCurrentWord()
        {
            // Built per call so the search sees the current dictionary and ignored words.
            DocumentProofingManager documentSpellChecker = new DocumentProofingManager(this.radRichTextBox.Document, this.radRichTextBox.SpellChecker, this.radRichTextBox.IgnoredWords);
            DocumentPosition traversingPosition = this.radRichTextBox.Document.Selection.Ranges.First.StartPosition;
            WordInfo wordInfo = documentSpellChecker.GetNextErrorWord(traversingPosition, traversingPosition);
            if (wordInfo != null)
            {
                this.IgnoreWord(wordInfo);
            }
        }

        public void IgnoreWord(WordInfo wordInfo)
        {
            Guard.ThrowExceptionIfNull(wordInfo, "wordInfo");
            // Only this occurrence is marked, whereas IgnoreAll adds the word to the ignored list.
            // The presenter refresh redraws the error decoration and is skipped when no presenter
            // is active.
            wordInfo.MarkAsCorrect();
            if (this.radRichTextBox.ActiveEditorPresenter != null)
            {
                this.radRichTextBox.ActiveEditorPresenter.UpdateProofingTextDecoration();
            }
        }

        public void IgnoreAll(string word)
        {
            this.radRichTextBox.IgnoredWords.AddWord(word);
        }

        public void AddToDictionary(string word)
        {
            this.radRichTextBox.SpellChecker.AddWord(word);
        }

        public ICollection<string> GetSuggestions(string word)
        {
            return this.radRichTextBox.SpellChecker.GetSuggestions(word);
        }

        public void ChangeWord(string suggestion)
        {
            Span replacementText = null;
            // Copies formatting from the first selected box backed by a Span, so the replacement
            // keeps the misspelled word's look. With no such box it falls back to
            // CurrentSpanStyle.
            InlineLayoutBox boxToReplace = this.radRichTextBox.Document.Selection.GetSelectedBoxes().FirstOrDefault(s => s.AssociatedDocumentElement is Span);
            if (boxToReplace != null)
            {
                replacementText = new Span((Span)boxToReplace.AssociatedDocumentElement);
            }
            else
            {
                replacementText = new Span(this.radRichTextBox.CurrentSpanStyle);
            }

            replacementText.Text = suggestion;
            // Inserted at the current selection, which callers set to the misspelled word
            // beforehand.
            this.radRichTextBox.InsertInline(replacementText);
        }

        public WordInfo MoveToNextError()
        {
            DocumentProofingManager documentSpellChecker = new DocumentProofingManager(this.radRichTextBox.Document, this.radRichTextBox.SpellChecker, this.radRichTextBox.IgnoredWords);
            // A copy, so moving it does not move the caret.
            DocumentPosition position = new DocumentPosition(this.radRichTextBox.Document.CaretPosition);
            // Starting at the sentence start rechecks earlier words in the caret's sentence.
            PositionSentenceWalker.MoveToSentenceBegin(position);
            WordInfo wordInfo = documentSpellChecker.GetNextErrorWord(position);
            if (wordInfo == null)
            {
                if (this.passedThroughEnd)
                {
                    return null;
                }

                // Wraps once. For example, with the caret past the last error, an error near the
                // top is found by this second search.
                position.MoveToFirstPositionInDocument();
                this.passedThroughEnd = true;
                wordInfo = documentSpellChecker.GetNextErrorWord(position);
            }
            if (wordInfo != null)
            {
                // Selecting the word is what lets a following ChangeWord replace it.
                wordInfo.WordPosition.SetSelection(this.radRichTextBox.Document);
            }

            return wordInfo;
        }
        
        public RadDocument CreateSpellCheckingContextDocument(TextRange incorrectWordRange)
        {
            return SpellCheckingContextDocumentFactory.Create(this.radRichTextBox.Document, incorrectWordRange);
        }

        public void ShowEditCustomDictionaryDialog()
        {
            this.radRichTextBox.ShowEditCustomDictionaryDialog();
        }

        public bool HasCustomDictionary()
        {
            return this.radRichTextBox.SpellChecker.GetCustomDictionary() != null;
        }

        public void ChangeAll(string incorrectWord, string suggestion)
        {
            List<TextRange> rangesTrackingDocumentChanges = this.FindIncorrectWordRanges(incorrectWord);
            this.ReplaceIncorrectWordRanges(suggestion, rangesTrackingDocumentChanges);
        }

        private List<TextRange> FindIncorrectWordRanges(string incorrectWord)
        {
            // Newlines are cleaned and regex characters escaped, then \b anchors whole words. For
            // example, "teh" matches in "teh." but not inside "tehran".
            string escapedIncorrectMisspelling = Regex.Escape(TelerikHelper.CleanUpNewLines(incorrectWord));
            string incorrectWordRegex = string.Format("\\b{0}\\b", escapedIncorrectMisspelling);
            DocumentTextSearch documentTextSearch = new DocumentTextSearch(this.radRichTextBox.Document);
            List<TextRange> rangesTrackingDocumentChanges = new List<TextRange>();
            // All matches are collected before any replacement happens. Each copy is built from
            // positions created with true, which are disposed after their range is replaced.
            foreach (TextRange incorrectWordRange in documentTextSearch.FindAll(incorrectWordRegex))
            {
                TextRange range = new TextRange(new DocumentPosition(incorrectWordRange.StartPosition, true), new DocumentPosition(incorrectWordRange.EndPosition, true));
                rangesTrackingDocumentChanges.Add(range);
            }
            return rangesTrackingDocumentChanges;
        }

        private void ReplaceIncorrectWordRanges(string suggestion, List<TextRange> rangesTrackingDocumentChanges)
        {
            // The undo group makes the whole Change All a single undo step.
            this.radRichTextBox.BeginUndoGroup();
            this.radRichTextBox.Document.Selection.Clear();

            foreach (TextRange incorrectWordRange in rangesTrackingDocumentChanges)
            {
                // A scratch selection over the range is used only to inspect its span boxes,
                // leaving the document selection alone.
                DocumentSelection selection = new DocumentSelection(this.radRichTextBox.Document);
                selection.SetSelectionStart(incorrectWordRange.StartPosition);
                selection.AddSelectionEnd(incorrectWordRange.EndPosition);
                // A range is skipped when any span box in it has SpellCheckResult equal to true.
                bool containsField = selection.GetSelectedBoxes<SpanLayoutBox>().Where(spanBox => spanBox.SpellCheckResult == true).Any();
                if (!containsField)
                {
                    incorrectWordRange.SetSelection(this.radRichTextBox.Document);
                    this.ChangeWord(suggestion);
                    // Positions are disposed only after their range has been replaced.
                    incorrectWordRange.StartPosition.Dispose();
                    incorrectWordRange.EndPosition.Dispose();
                }
            }
            this.radRichTextBox.EndUndoGroup(LocalizationManager.GetString("Documents_SpellCheckingDialog_ChangeAllUndoGroup_DisplayText"));
        }
    }
}
