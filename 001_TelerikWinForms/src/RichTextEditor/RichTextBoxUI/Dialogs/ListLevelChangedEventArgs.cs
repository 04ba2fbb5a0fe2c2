/*
 * Carries the index of the list level the user selected along with a list-level change
 * notification.
 */
using System;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public class ListLevelChangedEventArgs : EventArgs
    {
        public int SelectedListLevelIndex { get; private set; }

        public ListLevelChangedEventArgs(int selectedIndex)
        {
            this.SelectedListLevelIndex = selectedIndex;
        }
    }
}
