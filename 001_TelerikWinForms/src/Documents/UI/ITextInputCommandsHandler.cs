using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.UI
{
    /// <summary>
    /// Takes the text the user types (plain, composed by an input method, or a hyperlink) into the document.
    /// </summary>
    internal interface ITextInputCommandsHandler
    {
        bool InsertText(string text);

        bool InsertIMEText(InsertIMETextCommandContext context);

        void InsertHyperlink(HyperlinkInfo info);
    }
}
