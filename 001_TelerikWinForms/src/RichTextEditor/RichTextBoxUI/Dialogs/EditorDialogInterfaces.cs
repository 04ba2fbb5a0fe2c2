/*
 * Declares the contracts for the remaining editor windows: symbol, hyperlink, find and replace,
 * table, image, font, date and time, permission, cross-reference and table-of-contents dialogs,
 * plus the context menu and two mini toolbars. Every method returns void, and results go back
 * through callbacks, a context or the owner editor. The menu and both toolbars also expose Hide,
 * so the caller can dismiss them.
 */
using System;
using System.Collections.Generic;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.RichTextEditor;
using FontFamily = Telerik.WinControls.RichTextEditor.UI.FontFamily;
using UIPoint = Telerik.WinControls.RichTextEditor.UI.Point;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    // The remaining dialogs, menus and mini toolbars RadRichTextBox opens (RadRichTextBox.Dialogs.cs,
    // RadRichTextBoxUI.cs); each is implemented by the default form in RichTextBoxUI/Dialogs and may be
    // replaced through the editor's property of the same name.

    public interface IInsertSymbolWindow
    {
        void Show(Action<char, FontFamily> insertSymbolCallback, FontFamily fontFamily, RadRichTextBox owner);
    }

    public interface IInsertHyperlinkDialog
    {
        /// <summary>
        /// The default InsertHyperlinkDialog calls cancelCallback whenever it closes without OK.
        /// </summary>
        void ShowDialog(string text, HyperlinkInfo currentHyperlinkInfo, IEnumerable<string> bookmarkNames,
            Action<string, HyperlinkInfo> insertHyperlinkCallback, Action cancelCallback, RadRichTextBox owner);
    }

    public interface IFindReplaceDialog
    {
        /// <summary>
        /// Lets the caller check whether the window is already showing before opening it again.
        /// </summary>
        bool IsOpen { get; }

        void Show(RadRichTextBox richTextBox, Func<string, bool> findCallback, string textToFind);

        void Close();
    }

    public interface IInsertTableDialog
    {
        void ShowDialog(InsertTableDialogContext context);
    }

    public interface IFloatingBlockPropertiesDialog
    {
        /// <summary>
        /// The replace callback receives the original inline first and its edited copy second;
        /// FloatingBlockPropertiesDialog calls it that way.
        /// </summary>
        void ShowDialog(Inline selectedBlock, Action<Inline, Inline> replaceCallback, RadRichTextBox owner);
    }

    public interface IFontPropertiesDialog
    {
        void ShowDialog(FontPropertiesDialogContext context);
    }

    public interface IImageEditorDialog
    {
        void ShowDialog(Inline image, Action<Inline, Inline> replaceCallback, string executeToolName, RadRichTextBox owner);
    }

    public interface IInsertDateTimeDialog
    {
        /// <summary>
        /// Two ways back: the field callback for a field and the inline callback for fixed content;
        /// InsertDateTimeDialog uses one of them on each OK.
        /// </summary>
        void ShowDialog(Func<Field, bool> insertFieldCallback, Action<Inline> insertInlineCallback, RadRichTextBox owner);
    }

    public interface IChangeEditingPermissionsDialog
    {
        void ShowDialog(ChangeEditingPermissionsDialogContext context, RadRichTextBox owner);
    }

    public interface IInsertCrossReferenceWindow
    {
        void Show(InsertCrossReferenceWindowContext context, RadRichTextBox owner);
    }

    public interface IInsertTableOfContentsDialog
    {
        /// <summary>
        /// A method named Show need not be modeless: InsertTableOfContentsDialog implements this
        /// one modally, while InsertCrossReferenceWindow's Show leaves the window open without
        /// blocking.
        /// </summary>
        void Show(InsertTableOfContentsDialogContext context, RadRichTextBox owner);
    }

    public interface IContextMenu
    {
        event EventHandler Closed;

        void Show(UIPoint location, RadRichTextBox radRichTextBox);

        void Show(UIPoint location, RadRichTextBox radRichTextBox, WordInfo incorrectWordInfo);

        void Hide();
    }

    public interface ISelectionMiniToolBar
    {
        double Width { get; }

        double Height { get; }

        void Show(UIPoint location, RadRichTextBox owner);

        void SetOpacity(double opacity);

        void Hide();
    }

    public interface IImageMiniToolBar
    {
        void Show(UIPoint location, ImageInline imageInline, Action<ImageInline> replaceCurrentImageCallback, RadRichTextBox owner);

        void Hide();
    }
}
