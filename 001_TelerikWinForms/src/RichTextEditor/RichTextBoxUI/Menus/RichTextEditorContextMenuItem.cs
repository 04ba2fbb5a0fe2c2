using System;
using System.Drawing;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.RichTextBoxCommands;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
    /// <summary>
    /// Defines a <see cref="Telerik.WinControls.UI.RadMenuItem"/> for the context menu of the RichTextEditor.
    /// </summary>
    public class RichTextEditorContextMenuItem : RadMenuItem
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RichTextEditorContextMenuItem"/> class.
        /// </summary>
        public RichTextEditorContextMenuItem()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RichTextEditorContextMenuItem"/> class using the specified ID using <see cref="Telerik.WinControls.UI.RadMenuItem.Text"/>.
        /// </summary>
        /// <param name="text">The text that the new item will be set to.</param>
        public RichTextEditorContextMenuItem(string text)
            : base(text)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RichTextEditorContextMenuItem"/> class using 
        /// the specified text for <see cref="Telerik.WinControls.UI.RadMenuItem.Text"/> 
        /// and Image for <see cref="Telerik.WinControls.UI.RadMenuItem.Icon"/>.
        /// </summary>
        /// <param name="text">The text that the new item will be set to.</param>
        /// <param name="icon">The icon that the new item will be set to.</param>
        public RichTextEditorContextMenuItem(string text, Image icon)
            : base(text)
        {
            // The image is assigned after base(text) has run, so the text set by the base
            // constructor and this icon both apply.
            this.Image = icon;
        }

        /// <summary>
        /// Gets or sets the RichTextBoxCommandBase instance associated with the current instance of <see cref="RichTextEditorContextMenuItem"/>.
        /// It gets executed on the click event (<see cref="Telerik.WinControls.RadItem.Click"/>) of the derived <see cref="Telerik.WinControls.UI.RadMenuItem"/>.
        /// </summary>
        public RichTextBoxCommandBase Command { get; set; }

        /// <summary>
        /// Gets or sets the parameter to be used while executing the RichTextBoxCommandBase 
        /// that is associated with the current instance of <see cref="RichTextEditorContextMenuItem"/>.
        /// Executing occurs on the click event (<see cref="Telerik.WinControls.RadItem.Click"/>) of the widget.
        /// </summary>
        public object CommandParameter { get; set; }

        protected override System.Type ThemeEffectiveType
        {
            get
            {
                // Themes are looked up as for a plain RadMenuItem, so this subclass takes on the
                // standard menu item styling without a theme of its own.
                return typeof(RadMenuItem);
            }
        }

        /// <summary>
        /// Raises the <see cref="ClickEvent"/> event when the menu item is clicked.
        /// </summary>
        /// <param name="e">The <see cref="T:System.EventArgs"/> that contains the event data.</param>
        protected override void OnClick(EventArgs e)
        {
            // Base Click handlers run first, so the command executes only after any handlers
            // subscribed to Click.
            base.OnClick(e);
            // An item without a Command behaves as a plain menu item and only raises Click.
            if (this.Command == null)
            {
                return;
            }

            // A null parameter selects the parameterless Execute overload, so a null parameter is
            // never passed on to the command.
            if (this.CommandParameter != null)
            {
                this.Command.Execute(this.CommandParameter);
            }
            else
            {
                this.Command.Execute();
            }
        }
    }
}
