/*
 * Builds RichTextEditorContextMenuItem instances from a text, an image and an optional command
 * with its parameter. The two-argument overload passes a null command, so clicking that item runs
 * only the base click handling.
 */
using System.Drawing;
using Telerik.WinForms.Documents.RichTextBoxCommands;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
    /// <summary>
    /// Provides standard implementation regarding the creation of <see cref="RichTextEditorContextMenuItem"/> instances.
    /// </summary>
    internal static class RichTextEditorContextMenuItemFactory
    {
        public static RichTextEditorContextMenuItem CreateMenuItem(string text, Image icon)
        {
            return CreateMenuItem(text, icon, null, null);
        }

        public static RichTextEditorContextMenuItem CreateMenuItem(string text, Image icon, RichTextBoxCommandBase command, object commandParameter = null)
        {
            var item = new RichTextEditorContextMenuItem(text, icon);
            item.Command = command;
            
            // A null parameter is left unset, so the item's OnClick later calls the command's
            // parameterless Execute instead of Execute(parameter).
            if (commandParameter != null)
            {
                item.CommandParameter = commandParameter;
            }

            return item;
        }
    }
}
