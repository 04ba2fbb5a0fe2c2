/*
 * Builds hyperlink tooltip text and decides whether a click should follow a link, based on the
 * document's HyperlinkNavigationMode.
 */
using System;
using System.Text;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.UI
{
    static class HyperlinkNavigationModeHelper
    {
        public static string GetString(HyperlinkNavigationMode mode)
        {
            switch (mode)
            {
                case HyperlinkNavigationMode.CtrlClick:
                    return LocalizationManager.GetString("Documents_RadRichTextBox_HyperlinkToolTipCtrlClick");
                case HyperlinkNavigationMode.Click:
                    return LocalizationManager.GetString("Documents_RadRichTextBox_HyperlinkToolTipClick");
            }

            // Any mode other than the two above gives an empty hint.
            return string.Empty;
        }

        public static string GetHyperlinkUrl(Inline inline, string formatString)
        {
            string url = inline.HyperlinkURL;

            // URLs starting with the hidden bookmark prefix target a place in this document, so
            // localized "current document" text is shown instead of the raw value.
            if (url.StartsWith(BookmarkRangeStart.HiddenPrefix))
                url = LocalizationManager.GetString("Documents_RadRichTextBox_HyperlinkToolTipCurrentDocument");

            // formatString gets the shown URL as {0} and the navigation hint as {1}.
            string result = string.Format(formatString, url, GetString(inline.GetRootDocument().HyperlinkNavigationMode));

            return result;
        }

        internal static bool ShouldFireHyperlinkClick(HyperlinkNavigationMode mode)
        {
            switch (mode)
            {
                case HyperlinkNavigationMode.Click:
                    return true;
                case HyperlinkNavigationMode.CtrlClick:
                    // CtrlClick fires only if Ctrl (or the Mac equivalent) is held when this is
                    // checked.
                    return DocumentPresenterBase.IsCtrlOrMacPressed;
            }

            // Any other mode never fires a hyperlink click.
            return false;
        }
    }
}
