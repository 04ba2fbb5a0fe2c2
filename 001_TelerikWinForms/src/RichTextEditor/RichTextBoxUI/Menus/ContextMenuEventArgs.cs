using System.ComponentModel;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
    /// <summary>
    /// Defines a class that provides data for the <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuProvider.Opening"/> event.
    /// </summary>
    public class ContextMenuEventArgs : CancelEventArgs
    {
        /// <summary>
        /// Initializes a new instance of the ContextMenuEventArgs class.
        /// </summary>
        /// <param name="contextMenuGroupCollection">
        /// A <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroupCollection"/> that contains the groups of items of the context menu.
        /// </param>
        public ContextMenuEventArgs(ContextMenuGroupCollection contextMenuGroupCollection)
        {
            // The collection is stored by reference, so groups or items that an Opening handler
            // adds or removes change the menu that is later built from this same instance.
            this.ContextMenuGroupCollection = contextMenuGroupCollection;
        }

        /// <summary>
        /// Gets the <see cref="Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus.ContextMenuGroupCollection"/> that represents the collection of item groups in
        /// the current context menu menu.
        /// </summary>
        public ContextMenuGroupCollection ContextMenuGroupCollection { get; private set; }
    }
}
