/*
 * Switches the document layout mode from a command parameter and republishes the editor's
 * layout-mode changes as a typed event carrying the old and new modes. The constructor subscribes
 * to the editor's DocumentLayoutModeChanged. The handler raises LayoutModeChanged before updating
 * lastValue, so subscribers receive the previous mode as the old value. The command may run in
 * read-only ranges but never in protected documents.
 */
using System;
using Telerik.WinControls;
using Telerik.WinControls.Primitives;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Utils;

using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    public class ChangeLayoutModeCommand : RichTextBoxCommandBase
    {
        #region Fields

        /// <summary>
        /// Mode seen at the last change notification; it starts at the enum's default value, so the
        /// first event's old value is that default and not necessarily the mode the document opened
        /// with.
        /// </summary>
        private DocumentLayoutMode lastValue;
private Telerik.WinForms.RichTextEditor.RadRichTextBox editor;
        #endregion

        #region Events

        public event EventHandler<StylePropertyChangedEventArgs<DocumentLayoutMode>> LayoutModeChanged;

        #endregion

        #region Properties

        protected override bool CanExecuteInReadOnlyRange
        {
            get
            {
                return true;
            }
        }

        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument
        {
            get
            {
                return CanExecuteBehaviorInProtectedDocument.Never;
            }
        }

        #endregion

        #region Constructor

        public ChangeLayoutModeCommand(Telerik.WinForms.RichTextEditor.RadRichTextBox editor)
            : base(editor)
        {
this.editor = editor;
            this.editor.DocumentLayoutModeChanged += editor_DocumentLayoutModeChanged;
        }

        private void editor_DocumentLayoutModeChanged(object sender, EventArgs e)
        {
            // Order matters: raising before the assignment below is what lets lastValue serve as
            // the old value.
            this.OnLayoutModeChanged(this.lastValue, this.editor.Document.LayoutMode);
            this.lastValue = this.editor.Document.LayoutMode;
        }

        #endregion

        #region Execution

        protected override void ExecuteOverride(object parameter)
        {
            // A boxed DocumentLayoutMode is taken as it is, a string is parsed by name, and any
            // other parameter is ignored.
            DocumentLayoutMode listStyle = DocumentLayoutMode.Flow;
            bool canConvert = false;
            if (parameter is DocumentLayoutMode)
            {
                listStyle = (DocumentLayoutMode)parameter;
                canConvert = true;
            }
            else if (parameter is string)
            {
                canConvert = TelerikUtils.EnumTryParse<DocumentLayoutMode>((string)parameter, out listStyle);
            }

            if (canConvert)
            {
                this.AssociatedRichTextBox.ChangeLayoutMode(listStyle);
            }
        }

        /// <summary>
        /// Overridden as a no-op; this command's change notifications come from the editor event
        /// rather than from span-style updates.
        /// </summary>
        protected override void UpdateSpanStyle()
        {
        }

        #region Construction Helpers

        protected virtual void OnLayoutModeChanged(DocumentLayoutMode oldValue, DocumentLayoutMode newValue)
        {
            if (this.LayoutModeChanged != null)
            {
                this.LayoutModeChanged(this, new StylePropertyChangedEventArgs<DocumentLayoutMode>(oldValue, newValue));
            }
        }

        #endregion

        #endregion
    }
}
