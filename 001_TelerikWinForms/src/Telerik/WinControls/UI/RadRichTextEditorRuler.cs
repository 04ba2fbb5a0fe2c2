/*
 * A Windows Forms control that shows document rulers around a RadRichTextEditor and lays the
 * editor out inside them. The DocumentRulerElement is created in CreateChildItems and gets the
 * editor's RichTextBoxElement through AssociatedRichTextBox. If no editor is set, the first editor
 * added as a child control is associated automatically. On layout, an editor that is a direct
 * child is bounded by the ruler sizes and the ruler content's padding. On mouse moves, the control
 * takes the cursor of the element under the pointer.
 */
using System;
using System.Windows.Forms;
using Telerik.Licensing;
using Telerik.WinControls.Design;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinControls.Data;
using System.ComponentModel;
using System.Drawing.Design;
using Telerik.WinControls.UI;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinControls.UI
{
    [ToolboxItem(true)]
    [TelerikToolboxCategory("Editors")]
    [Docking(DockingBehavior.Ask)]
    [Designer(@"Telerik.WinControls.UI.Design.RichTextEditorRulerDesigner, Telerik.WinControls.UI.Design, Version=2015.2.623.40, Culture=neutral, PublicKeyToken=5bb2a467cbec794e")]
    [LicenseProvider(typeof(Telerik.Licensing.TelerikLicenseProvider))]
    public class RadRichTextEditorRuler : RadControl
    {
        DocumentRulerElement documentRulerElement;

        RadRichTextEditor associatedRichTextBox;

        private System.Windows.Forms.Cursor oldCursor;

        [Browsable(false)]
        public DocumentRulerElement DocumentRulerElement
        {
            get
            {
                return this.documentRulerElement;
            }
        }

        public RadRichTextEditorRuler()
        {
            // Relies on CreateChildItems having created the ruler element before this constructor
            // body runs.
            this.documentRulerElement.RightToLeft = false;
        }

        protected override Telerik.WinControls.ComponentInputBehavior CreateBehavior()
        {
            // The editor's input behavior supplies the SelectedElement that OnMouseMove reads.
            RadRichTextEditorComponentInputBehavior behavior = new RadRichTextEditorComponentInputBehavior(this);
            return behavior;
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            Telerik.WinControls.RichTextEditor.UI.FrameworkElement frameworkElement = this.Behavior.SelectedElement as Telerik.WinControls.RichTextEditor.UI.FrameworkElement;
            if (frameworkElement != null && frameworkElement.Cursor != null)
            {
                // The control's own cursor is saved only on first entry into an element with a
                // cursor, so moving between such elements does not overwrite it. It is restored
                // and cleared once the pointer is over no such element.
                if (this.oldCursor == null)
                {
                    this.oldCursor = this.Cursor;
                }
                this.Cursor = frameworkElement.Cursor;
                return;
            }
            if (this.oldCursor != null)
            {
                this.Cursor = this.oldCursor;
                this.oldCursor = null;
            }
        }

        protected override void CreateChildItems(RadElement parent)
        {
            base.CreateChildItems(parent);

            this.documentRulerElement = new DocumentRulerElement();
            parent.Children.Add(this.documentRulerElement);
        }

        [DefaultValue(null)]
        [Browsable(true)]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Visible)]
        public RadRichTextEditor AssociatedRichTextBox
        {
            get
            {
                return this.associatedRichTextBox;
            }
            set
            {
                if (this.associatedRichTextBox != value)
                {
                    this.associatedRichTextBox = value;
                    // Null clears the ruler element's editor; otherwise the ruler follows the
                    // editor's RichTextBoxElement.
                    this.documentRulerElement.AssociatedRichTextBox = this.associatedRichTextBox == null ? null : this.associatedRichTextBox.RichTextBoxElement;
                }
            }
        }

        protected override void OnControlAdded(ControlEventArgs e)
        {
            base.OnControlAdded(e);
            // An editor that is already set is not replaced by child controls added later.
            if (e.Control is RadRichTextEditor && this.AssociatedRichTextBox == null)
            {
                this.AssociatedRichTextBox = (RadRichTextEditor)e.Control;
            }
        }

        protected override void OnLayout(LayoutEventArgs e)
        {
            base.OnLayout(e);

            if (this.AssociatedRichTextBox != null && this.AssociatedRichTextBox.Parent == this)
            {
                Telerik.WinControls.RichTextEditor.UI.FrameworkElement rulerElement = this.documentRulerElement.Content as Telerik.WinControls.RichTextEditor.UI.FrameworkElement;
                System.Windows.Forms.Padding contentPadding = rulerElement == null ? System.Windows.Forms.Padding.Empty : rulerElement.Padding;
                // With rulers 20 wide and 20 high, padding of 5 on every side and a 200 by 200
                // control, the editor gets bounds at (25, 25) with size 170 by 170. Horizontal and
                // Vertical are the summed left plus right and top plus bottom paddings.
                this.AssociatedRichTextBox.SetBounds(this.documentRulerElement.VerticalRulerWidth + contentPadding.Left, this.documentRulerElement.HorizontalRulerHeight + contentPadding.Top,
                    this.Width - this.documentRulerElement.VerticalRulerWidth - contentPadding.Horizontal, this.Height - this.documentRulerElement.HorizontalRulerHeight - contentPadding.Vertical);
            }
        }

        protected override System.Drawing.Size DefaultSize
        {
            get
            {
                return new System.Drawing.Size(200, 200);
            }
        }
    }
}
