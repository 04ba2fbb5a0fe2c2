/*
 * Declares the contracts for the editor's watermark, protection, table, style, numbering, notes,
 * bookmark, bibliography, caption, code, tab stop, paragraph and proofing dialogs. Each interface
 * has one entry method, plus Close for the custom dictionary dialog. That method receives either a
 * context object or the data and callbacks the dialog works on, and most of them also take the
 * owning RadRichTextBox. Every entry method returns void, so results go back through callbacks or
 * the context.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Proofing;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.TableProperties;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    // The dialogs RadRichTextBox shows (RadRichTextBox.Dialogs.cs); each is implemented by the dialog form of the
    // same name and can be replaced through the RadRichTextBox property that holds it.

    public interface IWatermarkSettingsDialog
    {
        /// <summary>
        /// Takes the current watermark settings and a callback that receives the settings to apply.
        /// </summary>
        void ShowDialog(DocumentWatermarkSettings watermarkSettings, Action<DocumentWatermarkSettings> applyCallback, RadRichTextBox owner);
    }

    public interface IProtectDocumentDialog
    {
        void ShowDialog(Action<DocumentProtectionMode, string> protectDocumentCallback, RadRichTextBox owner);
    }

    public interface IUnprotectDocumentDialog
    {
        /// <summary>
        /// The callback takes a string and returns a bool, so the dialog gets an answer for each
        /// attempt.
        /// </summary>
        void ShowDialog(Func<string, bool> unprotectDocumentCallback, RadRichTextBox owner);
    }

    public interface ITablePropertiesDialog
    {
        void ShowDialog(TablePropertiesEditor tablePropertiesEditor, RadRichTextBox owner);
    }

    public interface ITableBordersDialog
    {
        /// <summary>
        /// Has the same parameter list as ITablePropertiesDialog.
        /// </summary>
        void ShowDialog(TablePropertiesEditor tablePropertiesEditor, RadRichTextBox owner);
    }

    public interface IStyleFormattingPropertiesDialog
    {
        void ShowDialog(StyleFormattingPropertiesDialogContext context);
    }

    public interface ISetNumberingValueDialog
    {
        void Show(SetNumberingValueDialogContext context);
    }

    public interface INotesDialog
    {
        void ShowDialog(NotesDialogContext context, RadRichTextBox owner);
    }

    public interface IManageBookmarksDialog
    {
        /// <summary>
        /// Bookmarks are fetched through the function for a given sorting type; insert, delete and
        /// go to each act on a bookmark name.
        /// </summary>
        void ShowDialog(Func<BookmarksSortingType, IEnumerable<BookmarkRangeStart>> getBookmarksFunction, Action<string> insertBookmarkAction, Action<string> deleteBookmarkAction, Action<string> gotoBookmarkAction, RadRichTextBox owner);
    }

    public interface IManageBibliographicSourcesDialog
    {
        void Show(ManageBibliographicSourcesDialogContext context);
    }

    public interface IInsertCaptionDialog
    {
        void Show(InsertCaptionDialogContext context, RadRichTextBox owner);
    }

    public interface ICodeFormattingDialog
    {
        void ShowDialog(CodeFormattingDialogContext context);
    }

    public interface ITabStopsPropertiesDialog
    {
        void ShowDialog(TabStopsPropertiesDialogContext context);
    }

    public interface IManageStylesDialog
    {
        void Show(ManageStylesDialogContext context);
    }

    public interface IAddNewBibliographicSourceDialog
    {
        void Show(AddNewBibliographicSourceDialogContext context, RadRichTextBox owner);
    }

    public interface IEditCustomDictionaryDialog
    {
        void ShowDialog(ICustomWordDictionary customWordDictionary, RadRichTextBox owner);

        /// <summary>
        /// The only interface here with Close, so the caller can shut this dialog from code.
        /// </summary>
        void Close();
    }

    public interface IParagraphPropertiesDialog
    {
        void ShowDialog(ParagraphPropertiesDialogContext context);
    }

    public interface ISpellCheckingDialog
    {
        void ShowDialog(SpellCheckingUIManager spellCheckingUIManager, RadRichTextBox owner);
    }
}
