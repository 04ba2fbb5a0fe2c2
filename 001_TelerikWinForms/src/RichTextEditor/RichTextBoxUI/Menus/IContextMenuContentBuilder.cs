using System;
using Telerik.WinForms.Documents.TextSearch;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus
{
    /// <summary>Builds the groups of items the editor's context menu shows for the current selection.</summary>
    public interface IContextMenuContentBuilder
    {
        /// <summary>The editor the menu is opened for.</summary>
        RadRichTextBox RadRichTextBox { get; set; }

        /// <summary>The misspelled word under the menu (null when there is none): its suggestions are offered.</summary>
        WordInfo IncorrectWordInfo { get; set; }

        ContextMenuGroupCollection Construct();
    }

    /// <summary>The context menu opened: where it is on the screen.</summary>
    public class ContextMenuPlacementEventArgs : EventArgs
    {
        public ContextMenuPlacementEventArgs(Telerik.WinControls.RichTextEditor.UI.Point location)
        {
            this.Location = location;
        }

        public Telerik.WinControls.RichTextEditor.UI.Point Location { get; private set; }
    }
}
