using System;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI;

namespace Telerik.WinControls.RichTextEditor.UI
{
    /// <summary>
    /// Takes the text typed at a presenter's caret into the editor that owns the presenter.
    /// Plain text is inserted as it is. Text composed by an input method goes through one
    /// composition: the first part starts it (an underlined span at the caret), later parts
    /// rewrite that span, and the committed text ends it (the span takes the real style).
    /// </summary>
    public class CaretTextInputHandler
    {
        private readonly IUILayerContainer presenter;
        private readonly Caret caret;
        private InsertIMETextCommandContext composition;

        public CaretTextInputHandler(IUILayerContainer presenter, Caret caret)
        {
            this.presenter = presenter;
            this.caret = caret;
        }

        /// <summary>Whether an input-method composition is in progress.</summary>
        public bool IsComposing
        {
            get { return this.composition != null; }
        }

        private ITextInputCommandsHandler Editor
        {
            get { return this.presenter != null ? this.presenter.Owner as ITextInputCommandsHandler : null; }
        }

        private StyleDefinition CurrentStyle
        {
            get
            {
                IDocumentEditorPresenterContainer owner = this.presenter != null ? this.presenter.Owner : null;
                return owner != null ? owner.CurrentEditingStyle : null;
            }
        }

        public void HandleTextInsertedWithoutIme(RadDocument document, string text)
        {
            ITextInputCommandsHandler editor = this.Editor;
            if (editor == null || string.IsNullOrEmpty(text))
            {
                return;
            }

            this.composition = null;
            editor.InsertText(text);
            this.RestartCaretBlink();
        }

        public void HandleTextInsertedWithIme(RadDocument document, string text, TextInsertedEventArgs args)
        {
            ITextInputCommandsHandler editor = this.Editor;
            if (editor == null)
            {
                return;
            }

            if (args.ShouldStartNewComposition || this.composition == null || this.composition.Document != document)
            {
                if (args.ShouldPersist)
                {
                    // Committed without a composition shown first: plain text.
                    this.HandleTextInsertedWithoutIme(document, text);
                    return;
                }

                this.composition = new InsertIMETextCommandContext(document, text, this.CurrentStyle);
                this.composition.CurrentInputEvent = InputEvents.OnPreviewTextInput;
                editor.InsertIMEText(this.composition);
                this.composition.CurrentInputEvent = InputEvents.OnTextInputUpdate;
                this.RestartCaretBlink();
                return;
            }

            this.composition.UpdateText(text);
            if (args.ShouldPersist)
            {
                this.composition.CurrentInputEvent = InputEvents.OnTextInput;
                editor.InsertIMEText(this.composition);
                this.composition = null;
            }
            else
            {
                this.composition.CurrentInputEvent = InputEvents.OnTextInputUpdate;
                editor.InsertIMEText(this.composition);
            }

            this.RestartCaretBlink();
        }

        private void RestartCaretBlink()
        {
            if (this.caret != null)
            {
                this.caret.Invalidate();
            }
        }
    }
}
