using System;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// Raised when the editor that receives input changes between the main document and a
    /// header, footer, note or comment editor.
    /// </summary>
    public class ActiveDocumentEditorChangedEventArgs : EventArgs
    {
        public ActiveDocumentEditorChangedEventArgs(Telerik.WinForms.RichTextEditor.RadRichTextBox oldEditor, Telerik.WinForms.RichTextEditor.RadRichTextBox newEditor, DocumentEditorType documentEditorType)
        {
            this.OldActiveEditor = oldEditor;
            this.NewActiveEditor = newEditor;
            this.DocumentEditorType = documentEditorType;
        }

        /// <summary>The editor that was active before the change.</summary>
        public Telerik.WinForms.RichTextEditor.RadRichTextBox OldActiveEditor { get; private set; }

        /// <summary>The editor that is active now.</summary>
        public Telerik.WinForms.RichTextEditor.RadRichTextBox NewActiveEditor { get; private set; }

        /// <summary>The kind of document part the new editor edits.</summary>
        public DocumentEditorType DocumentEditorType { get; private set; }
    }
}
