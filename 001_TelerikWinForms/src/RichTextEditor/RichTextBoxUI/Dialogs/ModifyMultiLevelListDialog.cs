/*
 * Lets the user edit the numbering text and starting index of each of the nine levels of a
 * ListStyle, and writes the results back only when OK is pressed. Init copies the style into
 * working state: each level text, shifted from zero-based placeholders {0}..{8} to one-based
 * {1}..{9}, goes into a text box and prevLevelTexts, and the starting indexes go into an array.
 * The text-box handlers keep each level's own placeholder present. The drop-down and spin editor
 * act on whichever text box was entered last. OK shifts the placeholders back, copies the starting
 * indexes, and runs the caller's callback.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Data;
using Telerik.WinForms.Documents.Model;
using System.Linq;
using System.Text;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public partial class ModifyMultiLevelListDialog : RadForm
    {
        /// <summary>
        /// The style being edited; it is changed only in radButtonOK_Click.
        /// </summary>
        ListStyle listStyle;
        /// <summary>
        /// Last accepted one-based text for each level, indexed by level minus one; TextChanged
        /// reverts to it when an edit removes the level's own placeholder.
        /// </summary>
        List<string> prevLevelTexts;
        /// <summary>
        /// The level box that the drop-down and spin editor act on; its Tag gives the level number.
        /// </summary>
        RadTextBoxControl lastFocusedTextBox;
        Action onListLevelTextChangedCallback;
        /// <summary>
        /// Working copy of each level's starting index, indexed by level minus one, so that Cancel
        /// leaves the style untouched.
        /// </summary>
        int[] startingIndexes;
        /// <summary>
        /// Cleared while Enter loads a level's index into the spin editor, so ValueChanged does not
        /// store that value under the previously focused level.
        /// </summary>
        bool shouldAcceptChange = true;

        public ModifyMultiLevelListDialog()
        {
            this.InitializeComponent();
            // Runs after InitializeComponent so the localized strings replace the designer's texts
            // rather than being overwritten by them.
            this.LocalizeStrings();
        }

        void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Header");
            this.radLabel1.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level1");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level2");
            this.radLabel3.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level3");
            this.radLabel4.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level4");
            this.radLabel5.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level5");
            this.radLabel6.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level6");
            this.radLabel7.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level7");
            this.radLabel8.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level8");
            this.radLabel9.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_Level9");
            this.radLabel10.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_IncludeLevelNumberFrom");
            this.radLabel11.Text = LocalizationManager.GetString("Documents_ModifyMultilevelList_StartingIndex");
            this.radButtonOK.Text = LocalizationManager.GetString("Ok");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }

        public void Show(ListStyle style, Action onListLevelTextChangedCallback)
        {
            this.listStyle = style;
            this.onListLevelTextChangedCallback = onListLevelTextChangedCallback;

            // ShowDialog is modal, so the lines after it run once the dialog has closed.
            this.Init();
            this.ShowDialog();
            this.radDropDownListLevelNumberFrom.Enabled = false;
            this.lastFocusedTextBox = this.radTextBoxControlLevel1;
            this.radTextBoxControlLevel1.Focus();
        }

        void Init()
        {
            // Nine slots, one per box; Init reads Levels[0] through Levels[8], so the style must
            // have at least nine levels. Each slot is filled before its box's Text is set, so a
            // TextChanged fired by that assignment compares against the new value.
            this.prevLevelTexts = new List<string>() { "", "", "", "", "", "", "", "", "" };
            this.prevLevelTexts[0] = this.AddOneToAllNumbers(this.listStyle.Levels[0].LevelText);
            this.prevLevelTexts[1] = this.AddOneToAllNumbers(this.listStyle.Levels[1].LevelText);
            this.prevLevelTexts[2] = this.AddOneToAllNumbers(this.listStyle.Levels[2].LevelText);
            this.prevLevelTexts[3] = this.AddOneToAllNumbers(this.listStyle.Levels[3].LevelText);
            this.prevLevelTexts[4] = this.AddOneToAllNumbers(this.listStyle.Levels[4].LevelText);
            this.prevLevelTexts[5] = this.AddOneToAllNumbers(this.listStyle.Levels[5].LevelText);
            this.prevLevelTexts[6] = this.AddOneToAllNumbers(this.listStyle.Levels[6].LevelText);
            this.prevLevelTexts[7] = this.AddOneToAllNumbers(this.listStyle.Levels[7].LevelText);
            this.prevLevelTexts[8] = this.AddOneToAllNumbers(this.listStyle.Levels[8].LevelText);
            this.radTextBoxControlLevel1.Text = this.prevLevelTexts[0];
            this.radTextBoxControlLevel2.Text = this.prevLevelTexts[1];
            this.radTextBoxControlLevel3.Text = this.prevLevelTexts[2];
            this.radTextBoxControlLevel4.Text = this.prevLevelTexts[3];
            this.radTextBoxControlLevel5.Text = this.prevLevelTexts[4];
            this.radTextBoxControlLevel6.Text = this.prevLevelTexts[5];
            this.radTextBoxControlLevel7.Text = this.prevLevelTexts[6];
            this.radTextBoxControlLevel8.Text = this.prevLevelTexts[7];
            this.radTextBoxControlLevel9.Text = this.prevLevelTexts[8];

            this.startingIndexes = new int[9];
            for (int i = 0; i < this.startingIndexes.Length; i++)
            {
                this.startingIndexes[i] = this.listStyle.Levels[i].StartingIndex;
            }
        }

        /// <summary>
        /// Replaces from {8} down to {0} so a value is shifted only once: "{0}.{1}" becomes
        /// "{0}.{2}" and then "{1}.{2}". Going upward would turn {0} into {1} and then into {2},
        /// and so on.
        /// </summary>
        string AddOneToAllNumbers(string text)
        {
            text = text.Replace("{8}", "{9}");
            text = text.Replace("{7}", "{8}");
            text = text.Replace("{6}", "{7}");
            text = text.Replace("{5}", "{6}");
            text = text.Replace("{4}", "{5}");
            text = text.Replace("{3}", "{4}");
            text = text.Replace("{2}", "{3}");
            text = text.Replace("{1}", "{2}");
            text = text.Replace("{0}", "{1}");

            return text;
        }

        /// <summary>
        /// The reverse of AddOneToAllNumbers. It runs upward for the same reason: "{1}.{2}" becomes
        /// "{0}.{2}" and then "{0}.{1}".
        /// </summary>
        string SubtractOneFromAllNumbers(string text)
        {
            text = text.Replace("{1}", "{0}");
            text = text.Replace("{2}", "{1}");
            text = text.Replace("{3}", "{2}");
            text = text.Replace("{4}", "{3}");
            text = text.Replace("{5}", "{4}");
            text = text.Replace("{6}", "{5}");
            text = text.Replace("{7}", "{6}");
            text = text.Replace("{8}", "{7}");
            text = text.Replace("{9}", "{8}");

            return text;
        }

        void radTextBoxControlLevel_TextChanged(object sender, EventArgs e)
        {
            RadTextBoxControl textBox = (RadTextBoxControl)sender;

            // Each box's Tag holds its one-based level, so level 3 must keep "{3}" in its text.
            int level = int.Parse(textBox.Tag.ToString());
            string levelKeyword = "{" + level + "}";

            // An edit that breaks the level's own placeholder is undone. For example, deleting the
            // closing brace from "{1}.{2}" in level 2 restores "{1}.{2}", keeping the caret index
            // the user had.
            if (!textBox.Text.Contains(levelKeyword))
            {
                int caretIdx = textBox.SelectionStart;
                textBox.Text = this.prevLevelTexts[level - 1];
                textBox.SelectionStart = caretIdx;
            }
            else
            {
                this.prevLevelTexts[level - 1] = textBox.Text;
            }
        }

        void radTextBoxControlLevel_Enter(object sender, EventArgs e)
        {
            RadTextBoxControl textBox = (RadTextBoxControl)sender;
            int level = int.Parse(textBox.Tag.ToString());

            this.shouldAcceptChange = false;
            // The spin editor shows the index of the level being entered. The flag is set around
            // this because lastFocusedTextBox still points at the old box at this moment.
            this.radSpinEditorStartingIndex.Value = decimal.Parse(this.startingIndexes[level - 1].ToString());
            this.shouldAcceptChange = true;

            this.lastFocusedTextBox = textBox;

            if (level == 1)
            {
                this.radDropDownListLevelNumberFrom.Enabled = false;
            }
            else
            {
                this.radDropDownListLevelNumberFrom.Enabled = true;

                // Offers every lower level as a placeholder to insert. For level 4 the list is
                // Level 1/{1}, Level 2/{2} and Level 3/{3}; level 1 has none, so the drop-down is
                // disabled.
                var list = new List<Tuple<string, string>>();
                for (int i = 2; i <= level; i++)
                {
                    list.Add(new Tuple<string, string>("Level " + (i - 1), "{" + (i - 1) + "}"));
                }

                // The handler is detached while the data source is rebound, so that binding does
                // not insert a placeholder into the text.
                this.radDropDownListLevelNumberFrom.SelectedIndexChanged -= this.radDropDownListLevelNumberFrom_SelectedIndexChanged;

                this.radDropDownListLevelNumberFrom.DisplayMember = "Item1";
                this.radDropDownListLevelNumberFrom.ValueMember = "Item2";
                this.radDropDownListLevelNumberFrom.DataSource = list;

                this.radDropDownListLevelNumberFrom.SelectedIndexChanged += this.radDropDownListLevelNumberFrom_SelectedIndexChanged;
            }
        }

        void radDropDownListLevelNumberFrom_SelectedIndexChanged(object sender, PositionChangedEventArgs e)
        {
            // The handler sets SelectedValue to null at its end, which can raise this event again;
            // this check stops that second pass.
            if (radDropDownListLevelNumberFrom.SelectedValue == null)
            {
                return;
            }

            string numberToInclude = this.radDropDownListLevelNumberFrom.SelectedValue.ToString();
            int currentLevel = int.Parse(this.lastFocusedTextBox.Tag.ToString());

            var sb = new StringBuilder(this.lastFocusedTextBox.Text);
            // Removes any copy of the chosen placeholder, then inserts it right before the level's
            // own placeholder. For level 3 with "{1}.{3}", choosing {2} gives "{1}.{2}{3}".
            // IndexOf finds a match because TextChanged keeps the own placeholder, and the chosen
            // one is always a lower level.
            sb.Replace(numberToInclude, "");
            int levelKeywordIndex = sb.ToString().IndexOf("{" + currentLevel + "}");
            sb.Insert(levelKeywordIndex, numberToInclude);

            this.lastFocusedTextBox.Text = sb.ToString();

            // Clearing the selection lets the same level be chosen again later.
            this.radDropDownListLevelNumberFrom.SelectedValue = null;
        }

        void radSpinEditorStartingIndex_ValueChanged(object sender, EventArgs e)
        {
            // Ignores changes made before any box is entered, and changes made by Enter while it
            // loads an index.
            if (this.lastFocusedTextBox == null || !this.shouldAcceptChange)
            {
                return;
            }

            int level = int.Parse(lastFocusedTextBox.Tag.ToString());
            // The cast is safe within the designer range of 1 to 10000.
            this.startingIndexes[level - 1] = (int)this.radSpinEditorStartingIndex.Value;
        }

        void radButtonOK_Click(object sender, EventArgs e)
        {
            this.DialogResult = System.Windows.Forms.DialogResult.OK;

            // The boxes hold one-based placeholders, so each text is shifted back to zero-based
            // before being stored in the style.
            this.listStyle.Levels[0].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel1.Text);
            this.listStyle.Levels[1].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel2.Text);
            this.listStyle.Levels[2].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel3.Text);
            this.listStyle.Levels[3].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel4.Text);
            this.listStyle.Levels[4].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel5.Text);
            this.listStyle.Levels[5].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel6.Text);
            this.listStyle.Levels[6].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel7.Text);
            this.listStyle.Levels[7].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel8.Text);
            this.listStyle.Levels[8].LevelText = this.SubtractOneFromAllNumbers(this.radTextBoxControlLevel9.Text);

            for (int i = 0; i < this.startingIndexes.Length; i++)
            {
                this.listStyle.Levels[i].StartingIndex = this.startingIndexes[i];
            }

            // Invoked without a null check, so Show must be passed a callback.
            this.onListLevelTextChangedCallback.Invoke();
            this.Close();
        }

        void radButtonCancel_Click(object sender, EventArgs e)
        {
            // Nothing is written to listStyle here, because all edits live only in the text boxes
            // and startingIndexes.
            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }
    }
}
