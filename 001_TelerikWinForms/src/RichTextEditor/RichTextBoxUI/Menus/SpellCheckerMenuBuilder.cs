/*
 * Builds the spell-checking group of the rich text box's context menu for one word reported as
 * misspelled. Construct returns an empty group if the spell checker now accepts the word.
 * Otherwise it adds up to five bold suggestions, a separator, and items that add the word to the
 * dictionary, ignore it once, ignore it everywhere, or open the spell-checking dialog. The click
 * handlers reuse the editor and word info captured by the constructor, so each builder serves a
 * single word.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Properties;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.Documents.UI.Extensibility;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
    public class SpellCheckerMenuBuilder
    {
        /// <summary>
        /// Caps the suggestion items: if GetSuggestions yields 8 words, only the first 5 are added.
        /// </summary>
        private const int SpellCheckingSuggestionsCount = 5;
        private RadRichTextBox radRichTextBox;
        private WordInfo incorrectWordInfo;

        public SpellCheckerMenuBuilder(RadRichTextBox radRichTextBox, WordInfo incorrectWordInfo)
        {
            this.radRichTextBox = radRichTextBox;
            this.incorrectWordInfo = incorrectWordInfo;
        }

        public virtual ContextMenuGroup Construct()
        {
            ContextMenuGroup spellCheckGroup = new ContextMenuGroup(ContextMenuGroupType.SpellCheckingCommands);

            string currentWord = this.incorrectWordInfo.Word;
            // A word the checker now accepts, for example one added to the dictionary since it was
            // marked, yields an empty group with no separator.
            if (radRichTextBox.SpellChecker.CheckWordIsCorrect(currentWord))
            {
                return spellCheckGroup;
            }

            this.AddSpellCheckingSuggestions(spellCheckGroup, currentWord);

            spellCheckGroup.Add(new RadMenuSeparatorItem());

            RadMenuItem addToDictionaryMenuItem = new RadMenuItem();
            addToDictionaryMenuItem.Text = LocalizationManager.GetString("Documents_ContextMenu_SpellChecker_AddToDictionary");
            // The item stays visible but is disabled when the spell checker reports that it cannot
            // add words.
            addToDictionaryMenuItem.Enabled = radRichTextBox.SpellChecker.CanAddWord();
            addToDictionaryMenuItem.Click += addToDictionaryMenuItem_Click;
            spellCheckGroup.Add(addToDictionaryMenuItem);

            RadMenuItem ignoreMenuItem = new RadMenuItem();
            ignoreMenuItem.Text = LocalizationManager.GetString("Documents_ContextMenu_SpellChecker_IgnoreWord");
            ignoreMenuItem.Click += ignoreMenuItem_Click;
            spellCheckGroup.Add(ignoreMenuItem);

            RadMenuItem ignoreAllMenuItem = new RadMenuItem();
            ignoreAllMenuItem.Text = LocalizationManager.GetString("Documents_ContextMenu_SpellChecker_IgnoreAll");
            ignoreAllMenuItem.Click += this.ignoreAllMenuItem_Click;
            spellCheckGroup.Add(ignoreAllMenuItem);

            var spellingDialogItem = RichTextEditorContextMenuItemFactory.CreateMenuItem(
                LocalizationManager.GetString("Documents_ContextMenu_SpellChecker_ShowSpellCheckingDialog"),
                Resources.EnableSpellCheck16,
                radRichTextBox.Commands.ShowSpellCheckingDialogCommand);
            spellCheckGroup.Add(spellingDialogItem);

            return spellCheckGroup;
        }

        private void AddSpellCheckingSuggestions(ContextMenuGroup spellCheckSuggestions, string currentWord)
        {
            int suggestionsCount = 0;

            foreach (string suggestion in radRichTextBox.SpellChecker.GetSuggestions(currentWord))
            {
                RadMenuItem suggestionItem = new RadMenuItem();
                suggestionItem.Text = suggestion;
                // Builds a new font from the item's current font with the Bold style.
                suggestionItem.Font = new System.Drawing.Font(suggestionItem.Font, System.Drawing.FontStyle.Bold);
                suggestionItem.Click += SpellCheckSuggestionItem_Click;

                spellCheckSuggestions.Add(suggestionItem);

                suggestionsCount++;
                // The counter is checked after each add, so the break stops enumerating the
                // suggestions once the fifth item is in.
                if (suggestionsCount >= SpellCheckingSuggestionsCount)
                {
                    break;
                }
            }

            // With no suggestions, a disabled placeholder item is shown so the group still starts
            // with an entry.
            if (suggestionsCount == 0)
            {
                spellCheckSuggestions.Add(new RadMenuItem()
                {
                    Text = LocalizationManager.GetString("Documents_ContextMenu_SpellChecker_NoSpellingSuggestions"),
                    Enabled = false
                });
            }
        }

        private void ignoreMenuItem_Click(object sender, EventArgs e)
        {
            SpellCheckingUIManager uiManager = new SpellCheckingUIManager(radRichTextBox);
            uiManager.IgnoreWord(this.incorrectWordInfo);
        }
        
        private void ignoreAllMenuItem_Click(object sender, EventArgs e)
        {
            // Adds only the word text to the editor's ignored words. Ignore once instead passes
            // the whole WordInfo, including its position, to SpellCheckingUIManager.
            radRichTextBox.IgnoredWords.AddWord(this.incorrectWordInfo.Word);
        }

        private void addToDictionaryMenuItem_Click(object sender, EventArgs e)
        {
            try
            {
                // An InvalidOperationException from AddWord is reported in a message box instead
                // of propagating, and UpdateEditorLayout runs in either case.
                radRichTextBox.SpellChecker.AddWord(this.incorrectWordInfo.Word);
            }
            catch (InvalidOperationException)
            {
                RadMessageBox.Show(LocalizationManager.GetString("Documents_ContextMenu_SpellChecker_AddingWordsNotAvailable"));
            }
            radRichTextBox.UpdateEditorLayout();
        }

        private void SpellCheckSuggestionItem_Click(object sender, EventArgs e)
        {
            RadMenuItem item = (RadMenuItem)sender;
            // The replacement text is read from the clicked item, so one handler serves every
            // suggestion item.
            string currentWord = item.Text;

            // The misspelled word's position is selected in the document before ChangeWord
            // receives the suggestion text; keep this order.
            this.incorrectWordInfo.WordPosition.SetSelection(radRichTextBox.Document);
            SpellCheckingUIManager uiManager = new SpellCheckingUIManager(radRichTextBox);
            uiManager.ChangeWord(currentWord);
        }
    }
}
