using System;
using System.Drawing;
using System.Windows.Forms;
using Telerik.WinControls.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>
    /// Base of the editor's simpler default dialogs: a fixed dialog laid out as rows of a label and
    /// a control, with OK and Cancel (OK runs Apply and closes when it returns true). The owner is
    /// the form hosting the editor, so the dialog opens centred over it.
    /// </summary>
    public class EditorDialogBase : RadForm
    {
        private readonly TableLayoutPanel rows;
        private readonly FlowLayoutPanel buttons;

        public EditorDialogBase()
        {
            this.FormBorderStyle = FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.CenterParent;
            this.AutoSize = true;
            this.AutoSizeMode = AutoSizeMode.GrowAndShrink;
            this.Padding = new Padding(8);

            this.rows = new TableLayoutPanel { ColumnCount = 2, AutoSize = true, Dock = DockStyle.Top };
            this.buttons = new FlowLayoutPanel { FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft, AutoSize = true, Dock = DockStyle.Bottom };
            this.OkButton = new Button { Text = LocalizationManager.GetString("Ok"), DialogResult = DialogResult.None };
            this.CancelDialogButton = new Button { Text = LocalizationManager.GetString("Cancel"), DialogResult = DialogResult.Cancel };
            this.OkButton.Click += (s, e) => this.OnOk();
            this.buttons.Controls.Add(this.CancelDialogButton);
            this.buttons.Controls.Add(this.OkButton);
            this.Controls.Add(this.rows);
            this.Controls.Add(this.buttons);
            this.AcceptButton = this.OkButton;
            this.CancelButton = this.CancelDialogButton;
        }

        protected Button OkButton { get; private set; }

        protected Button CancelDialogButton { get; private set; }

        protected FlowLayoutPanel ButtonPanel
        {
            get { return this.buttons; }
        }

        /// <summary>Adds a row: the label (none when null) and the control.</summary>
        protected T AddRow<T>(string label, T control) where T : Control
        {
            int row = this.rows.RowCount++;
            if (label != null)
            {
                this.rows.Controls.Add(new Label { Text = label, AutoSize = true, Anchor = AnchorStyles.Left, Margin = new Padding(3, 6, 3, 3) }, 0, row);
                this.rows.Controls.Add(control, 1, row);
            }
            else
            {
                this.rows.Controls.Add(control, 0, row);
                this.rows.SetColumnSpan(control, 2);
            }

            if (control.Width < 160 && !(control is CheckBox) && !(control is RadioButton))
            {
                control.Width = 200;
            }

            return control;
        }

        protected static NumericUpDown Number(decimal min, decimal max, decimal value, int decimals = 0)
        {
            return new NumericUpDown { Minimum = min, Maximum = max, DecimalPlaces = decimals, Value = Math.Max(min, Math.Min(max, value)) };
        }

        /// <summary>Opens the dialog modally over the editor's form.</summary>
        protected DialogResult ShowDialogOver(RadRichTextBox owner)
        {
            Form ownerForm = owner != null && owner.ElementTree != null && owner.ElementTree.Control != null ? owner.ElementTree.Control.FindForm() : null;
            return ownerForm != null ? this.ShowDialog(ownerForm) : this.ShowDialog();
        }

        /// <summary>Opens the dialog without blocking, over the editor's form.</summary>
        protected void ShowOver(RadRichTextBox owner)
        {
            Form ownerForm = owner != null && owner.ElementTree != null && owner.ElementTree.Control != null ? owner.ElementTree.Control.FindForm() : null;
            this.Owner = ownerForm;
            this.Show();
            this.Activate();
        }

        /// <summary>A window opened without blocking (ShowOver) hides when the user closes it, so it can be shown again.</summary>
        protected override void OnFormClosing(FormClosingEventArgs e)
        {
            base.OnFormClosing(e);
            if (!this.Modal && e.CloseReason == CloseReason.UserClosing)
            {
                e.Cancel = true;
                this.Hide();
            }
        }

        /// <summary>Applies the dialog's values; false keeps the dialog open.</summary>
        protected virtual bool Apply()
        {
            return true;
        }

        private void OnOk()
        {
            if (this.Apply())
            {
                this.DialogResult = DialogResult.OK;
                this.Close();
            }
        }
    }
}
