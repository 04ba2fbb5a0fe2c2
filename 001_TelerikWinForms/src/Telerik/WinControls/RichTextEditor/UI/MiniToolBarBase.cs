/*
 * Base form for the editor's floating mini toolbars: a top-most, rounded, manually positioned
 * popup that is kept out of the taskbar. ShowPopup attaches it to the editor's form and shows it
 * at a given location, and HidePopup hides it along with the editor's context menu.
 */
using System.Windows.Forms;
using Telerik.WinControls.UI;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class MiniToolBarBase : ShapedForm
    {
        protected Telerik.WinForms.RichTextEditor.RadRichTextBox radRichTextBox;

        private System.ComponentModel.IContainer components;

        private RoundRectShape roundRectShape1;

        public MiniToolBarBase()
        {
            this.InitializeComponent();
        }

        public bool IsPopupOpen => this.Visible;

        protected void ShowPopup(Point location, Telerik.WinForms.RichTextEditor.RadRichTextBox radRichTextBox)
        {
            // Making the editor's form the owner keeps the popup tied to that window.
            this.Owner = radRichTextBox.ElementTree.Control.FindForm();
            this.radRichTextBox = radRichTextBox;
            this.Location = (System.Drawing.Point)location;
            this.Show();
        }

        protected void HidePopup()
        {
            if (this.IsPopupOpen)
            {
                this.Hide();
                
                // The context menu is hidden only when one is enabled and set; hiding the popup
                // alone leaves it open.
                if (this.radRichTextBox.IsContextMenuEnabled && this.radRichTextBox.ContextMenu != null)
                {
                    this.radRichTextBox.ContextMenu.Hide();
                }
            }
        }

        public void SetOpacity(double opacity)
        {
            this.Opacity = opacity;
        }

        /// <summary>
        /// Only the designer container's components are disposed here; the stored editor reference
        /// is not.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && this.components != null)
            {
                this.components.Dispose();
            }

            base.Dispose(disposing);
        }

        private void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            this.roundRectShape1 = new RoundRectShape(this.components);
            this.SuspendLayout();
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = AutoScaleMode.Font;
            this.ClientSize = new System.Drawing.Size(284, 262);
            this.Name = "MiniToolBarBase";
            this.Shape = this.roundRectShape1;
            this.ShowInTaskbar = false;
            this.StartPosition = FormStartPosition.Manual;
            this.Text = "MiniToolBarBase";
            this.TopMost = true;
            this.ResumeLayout(false);
        }
    }
}
