/*
 * Provides three editor tool windows built from labelled rows and a button panel: a symbol picker,
 * find and replace, and a spelling walk-through. The symbol and find windows keep the callback and
 * owner passed to their latest Show call, stay alive when closed, and are re-shown over the owner
 * on later calls. The spelling window is modal: it holds its manager and current error only while
 * open and asks the manager for the next error after every action. Each Apply override runs the
 * window's main action and returns false.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.Documents.UI.Extensibility;
using UI = Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// The characters of a font in a grid; double-click or Insert inserts the chosen one. Stays
    /// open (hidden when closed) so several symbols can be inserted.
    /// </summary>
    public class InsertSymbolDialog : EditorDialogBase, IInsertSymbolWindow
    {
        /// <summary>
        /// Items are plain font-name strings, so Show can find a font by IndexOf on a name and
        /// FillSymbols can read SelectedItem as a string.
        /// </summary>
        private readonly ComboBox font;
        private readonly ListView symbols;
        /// <summary>
        /// Null until the first Show call, and InsertSelected does nothing while it is null.
        /// </summary>
        private Action<char, UI.FontFamily> insertCallback;

        public InsertSymbolDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_InsertSymbolDialog_Symbol");
            this.font = this.AddRow(LocalizationManager.GetString("Documents_InsertSymbolDialog_Font"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            this.font.Items.AddRange(FontFamily.Families.Select(f => (object)f.Name).ToArray());
            // A null label gives the grid a row with no caption.
            this.symbols = this.AddRow(null, new ListView { View = View.LargeIcon, Width = 460, Height = 260, MultiSelect = false, HideSelection = false });
            this.font.SelectedIndexChanged += (s, e) => this.FillSymbols();
            this.symbols.DoubleClick += (s, e) => this.InsertSelected();
            this.OkButton.Text = LocalizationManager.GetString("Documents_InsertSymbolDialog_Insert");
            this.CancelDialogButton.Text = LocalizationManager.GetString("Documents_InsertSymbolDialog_Close");
            // Close only hides the window, so the instance, its font choice and its callback
            // survive until the next Show.
            this.CancelDialogButton.Click += (s, e) => this.Hide();
        }

        public void Show(Action<char, UI.FontFamily> insertSymbolCallback, UI.FontFamily fontFamily, RadRichTextBox owner)
        {
            this.insertCallback = insertSymbolCallback;
            // A null family or a name that is not installed falls back to the first font. For
            // example, a Source that is not in the list gives index -1, so index 0 is selected.
            // Changing the selection raises SelectedIndexChanged, which refills the grid.
            string name = fontFamily != null ? fontFamily.Source : null;
            int index = name != null ? this.font.Items.IndexOf(name) : -1;
            this.font.SelectedIndex = index >= 0 ? index : (this.font.Items.Count > 0 ? 0 : -1);
            // When the window is already visible, only the callback and the font are updated.
            if (!this.Visible)
            {
                this.ShowOver(owner);
            }
        }

        private void FillSymbols()
        {
            // BeginUpdate and EndUpdate stop redrawing while up to 2000 items are added one by
            // one.
            this.symbols.BeginUpdate();
            this.symbols.Items.Clear();
            string name = this.font.SelectedItem as string;
            if (name != null)
            {
                this.symbols.Font = new Font(name, 14f);
                // Control and whitespace characters would show as blank cells, so they are
                // dropped. At most the first 2000 supported characters are listed.
                foreach (char c in FontManager.GetSupportedCharacters(new UI.FontFamily(name)).Where(c => !char.IsControl(c) && !char.IsWhiteSpace(c)).Take(2000))
                {
                    // The character is kept in Tag, and InsertSelected casts it back from there.
                    this.symbols.Items.Add(new ListViewItem(c.ToString()) { Tag = c });
                }
            }

            this.symbols.EndUpdate();
        }

        private void InsertSelected()
        {
            if (this.symbols.SelectedItems.Count == 0 || this.insertCallback == null)
            {
                return;
            }

            // The family comes from the selected font name, which is the font the grid was last
            // filled from.
            this.insertCallback((char)this.symbols.SelectedItems[0].Tag, new UI.FontFamily((string)this.font.SelectedItem));
        }

        protected override bool Apply()
        {
            this.InsertSelected();
            return false;
        }
    }

    /// <summary>
    /// Find and replace over the whole document: Find Next selects the next occurrence after the
    /// caret (wrapping to the start), Replace replaces the selected occurrence and finds the next,
    /// Replace All replaces every occurrence (from the end, so earlier ranges stay valid).
    /// </summary>
    public class FindReplaceDialog : EditorDialogBase, IFindReplaceDialog
    {
        private readonly TextBox find;
        private readonly TextBox replace;
        private RadRichTextBox owner;
        /// <summary>
        /// Given by the owner, it receives the search text, and its bool result decides whether the
        /// not-found message appears.
        /// </summary>
        private Func<string, bool> findCallback;

        public FindReplaceDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_FindReplaceDialog_FindAndReplace");
            this.find = this.AddRow(LocalizationManager.GetString("Documents_FindReplaceDialog_FindWhat"), new TextBox());
            this.replace = this.AddRow(LocalizationManager.GetString("Documents_FindReplaceDialog_ReplaceWith"), new TextBox());
            this.OkButton.Text = LocalizationManager.GetString("Documents_FindReplaceDialog_FindNext");
            Button replaceButton = new Button { Text = LocalizationManager.GetString("Documents_FindReplaceDialog_Replace") };
            Button replaceAll = new Button { Text = LocalizationManager.GetString("Documents_FindReplaceDialog_ReplaceAll") };
            replaceButton.Click += (s, e) => this.ReplaceCurrent();
            replaceAll.Click += (s, e) => this.ReplaceAll();
            this.ButtonPanel.Controls.Add(replaceAll);
            this.ButtonPanel.Controls.Add(replaceButton);
            this.CancelDialogButton.Text = LocalizationManager.GetString("Documents_FindReplaceDialog_Close");
            this.CancelDialogButton.Click += (s, e) => this.Hide();
        }

        /// <summary>
        /// True only while the window is shown. A closed window is hidden, so it reports false.
        /// </summary>
        public bool IsOpen
        {
            get { return this.Visible; }
        }

        public void Show(RadRichTextBox richTextBox, Func<string, bool> findCallback, string textToFind)
        {
            this.owner = richTextBox;
            this.findCallback = findCallback;
            // A null or empty argument keeps the previous search text in the box.
            if (!string.IsNullOrEmpty(textToFind))
            {
                this.find.Text = textToFind;
            }

            if (!this.Visible)
            {
                this.ShowOver(richTextBox);
            }

            // Selecting the whole search text lets the user type over it at once.
            this.find.Focus();
            this.find.SelectAll();
        }

        private bool FindNext()
        {
            if (string.IsNullOrEmpty(this.find.Text) || this.findCallback == null)
            {
                return false;
            }

            // A false result shows the message box, and the same value is returned to the caller.
            bool found = this.findCallback(this.find.Text);
            if (!found)
            {
                MessageBox.Show(this, LocalizationManager.GetString("Documents_FindReplaceDialog_SearchedTextNotFound"), this.Text);
            }

            return found;
        }

        private void ReplaceCurrent()
        {
            if (this.owner == null || string.IsNullOrEmpty(this.find.Text))
            {
                return;
            }

            RadDocument document = this.owner.Document;
            // Replaces only when the current selection exactly matches the search text, using an
            // ordinal, case-sensitive compare. For example, searching "cat" with "Cat" selected
            // does not replace and only finds the next match. So a first click may just select a
            // match, and the next click replaces it.
            if (!document.Selection.IsEmpty && string.Equals(document.Selection.GetSelectedText(false), this.find.Text, StringComparison.Ordinal))
            {
                this.owner.Insert(this.replace.Text);
            }

            this.FindNext();
        }

        private void ReplaceAll()
        {
            if (this.owner == null || string.IsNullOrEmpty(this.find.Text))
            {
                return;
            }

            RadDocument document = this.owner.Document;
            // Regex.Escape makes FindAll, which takes a pattern, match the search text literally.
            // For example, "a.b" matches only "a.b" and not "axb".
            List<TextRange> ranges = new DocumentTextSearch(document).FindAll(Regex.Escape(this.find.Text)).ToList();
            // Replacing moves the text after a range, so ranges are handled from last to first.
            // With matches at offsets 5 and 20, replacing the one at 20 first leaves the one at 5
            // where it was.
            for (int i = ranges.Count - 1; i >= 0; i--)
            {
                document.Selection.SetSelection(ranges[i].StartPosition, ranges[i].EndPosition);
                this.owner.Insert(this.replace.Text);
            }

            // The count is shown even when it is zero, and it is also appended in parentheses
            // after the formatted message.
            MessageBox.Show(this, string.Format(LocalizationManager.GetString("Documents_FindReplaceDialog_RepaceAllMessage"), ranges.Count) + " (" + ranges.Count + ")", this.Text);
        }

        protected override bool Apply()
        {
            // The main button finds the next match, and the window stays open.
            this.FindNext();
            return false;
        }
    }

    /// <summary>
    /// Walks the spelling errors of the document one at a time: the word, its suggestions, and
    /// Ignore, Ignore All, Add to Dictionary, Change and Change All.
    /// </summary>
    public class SpellCheckingDialog : EditorDialogBase, ISpellCheckingDialog
    {
        private readonly TextBox word;
        private readonly ListBox suggestions;
        /// <summary>
        /// Set only for the length of ShowDialog. The action buttons and Apply check it, so clicks
        /// made outside that span do nothing.
        /// </summary>
        private SpellCheckingUIManager manager;
        /// <summary>
        /// The error being shown. It is null when no error remains, which also blocks the actions.
        /// </summary>
        private WordInfo current;

        public SpellCheckingDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_SpellCheckingDialog_SpellChecking");
            this.word = this.AddRow(LocalizationManager.GetString("Documents_SpellCheckingDialog_NotInDictionary"), new TextBox());
            this.suggestions = this.AddRow(LocalizationManager.GetString("Documents_SpellCheckingDialog_Suggestions"), new ListBox { Height = 140 });
            this.AddAction("Documents_SpellCheckingDialog_Ignore", () => this.manager.IgnoreCurrentWord());
            this.AddAction("Documents_SpellCheckingDialog_IgnoreAll", () => this.manager.IgnoreAll(this.current.Word));
            this.AddAction("Documents_SpellCheckingDialog_AddToDictionary", () => this.manager.AddToDictionary(this.current.Word));
            // The replacement is whatever the word box holds: the typed text, or a suggestion
            // copied in from the list.
            this.AddAction("Documents_SpellCheckingDialog_ChangeAll", () => this.manager.ChangeAll(this.current.Word, this.GetReplacement()));
            this.OkButton.Text = LocalizationManager.GetString("Documents_SpellCheckingDialog_Change");
            // Picking a suggestion copies it into the word box, so Change and Change All use it.
            this.suggestions.SelectedIndexChanged += (s, e) =>
            {
                if (this.suggestions.SelectedItem != null)
                {
                    this.word.Text = (string)this.suggestions.SelectedItem;
                }
            };
        }

        private void AddAction(string key, Action action)
        {
            Button button = new Button { Text = LocalizationManager.GetString(key), AutoSize = true };
            // Each action runs only while a manager and a current word exist, and it is always
            // followed by a move to the next error.
            button.Click += (s, e) =>
            {
                if (this.manager != null && this.current != null)
                {
                    action();
                    this.MoveNext();
                }
            };
            this.ButtonPanel.Controls.Add(button);
        }

        private string GetReplacement()
        {
            return this.word.Text;
        }

        public void ShowDialog(SpellCheckingUIManager spellCheckingUIManager, RadRichTextBox owner)
        {
            this.manager = spellCheckingUIManager;
            // The first error is fetched before the window opens. If there is none, only the
            // completion message is shown.
            if (!this.MoveNext())
            {
                MessageBox.Show(LocalizationManager.GetString("Documents_SpellCheckingDialog_SpellCheckIsComplete"));
                this.manager = null;
                return;
            }

            // Blocks until the window closes, then clears the manager and current word so no stale
            // state remains for the next run.
            this.ShowDialogOver(owner);
            this.manager = null;
            this.current = null;
        }

        /// <summary>Shows the next error; closes the dialog (and says so) when there is none.</summary>
        private bool MoveNext()
        {
            this.current = this.manager.MoveToNextError();
            if (this.current == null)
            {
                // When the last error is handled while the window is open, the user is told,
                // DialogResult is set to OK, and the modal window closes.
                if (this.Visible)
                {
                    MessageBox.Show(this, LocalizationManager.GetString("Documents_SpellCheckingDialog_SpellCheckIsComplete"), this.Text);
                    this.DialogResult = DialogResult.OK;
                    this.Close();
                }

                return false;
            }

            this.word.Text = this.current.Word;
            this.suggestions.Items.Clear();
            // The manager's suggestions are cast to objects so they can be added to the list in
            // one call.
            this.suggestions.Items.AddRange(this.manager.GetSuggestions(this.current.Word).Cast<object>().ToArray());
            return true;
        }

        protected override bool Apply()
        {
            if (this.manager != null && this.current != null)
            {
                // Changes the current occurrence to the word box text, then moves on. The window
                // stays open until MoveNext finds no further error.
                this.manager.ChangeWord(this.GetReplacement());
                this.MoveNext();
            }

            return false;
        }
    }
}
