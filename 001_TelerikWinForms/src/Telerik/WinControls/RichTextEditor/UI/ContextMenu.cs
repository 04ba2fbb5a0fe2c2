/*
 * Shows a rich text box's context menu in a drop-down menu. On each show, the old items are
 * cleared, and a content builder builds groups of items for the box and an optional misspelled
 * word. Showing listeners may change or cancel those groups, and the non-empty groups are then
 * added with separators between them. Items that carry a command are enabled according to its
 * CanExecute. The drop-down's opened and closed events are passed on as Opened and Closed, and a
 * close caused by the mouse also hides the selection mini toolbar.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.RichTextEditor.RichTextBoxUI.Menus;

namespace Telerik.WinControls.RichTextEditor.UI
{
    public class ContextMenu : IContextMenu
    {
        private RadDropDownMenu radDropDownMenu;

        private ISelectionMiniToolBar selectionMiniToolBar;

        private RadRichTextBox radRichTextBox;
        private IContextMenuContentBuilder defaultContentBuilder;
        /// <summary>
        /// Set when the popup closes because of the mouse; the DropDownClosed handler acts on it
        /// and resets it.
        /// </summary>
        private bool closeMiniToolBarOnClose = false;

        public ContextMenu()
        {
            this.radDropDownMenu = new RadDropDownMenu();
            this.radDropDownMenu.DropDownClosed += new EventHandler(radDropDownMenu_DropDownClosed);
            this.radDropDownMenu.DropDownOpened += new EventHandler(radDropDownMenu_DropDownOpened);
            this.radDropDownMenu.PopupClosing += new RadPopupClosingEventHandler(radDropDownMenu_PopupClosing);
        }

        public IContextMenuContentBuilder ContentBuilder { get; set; }

        public event EventHandler<ContextMenuEventArgs> Showing;

        public event EventHandler Closed;

        public event EventHandler<ContextMenuPlacementEventArgs> Opened;

        /// <summary>
        /// Created on first use and then reused across shows; it is consulted only when
        /// ContentBuilder is null.
        /// </summary>
        private IContextMenuContentBuilder DefaultContentBuilder
        {
            get
            {
                if (this.defaultContentBuilder == null)
                {
                    this.defaultContentBuilder = new ContextMenuContentBuilder();
                }

                return this.defaultContentBuilder;
            }
        }

        public void Show(Point location, RadRichTextBox radRichTextBox)
        {
            this.ShowMenu(location, radRichTextBox, null);
        }

        public void Show(Point location, RadRichTextBox radRichTextBox, Telerik.WinForms.Documents.TextSearch.WordInfo incorrectWordInfo)
        {
            this.ShowMenu(location, radRichTextBox, incorrectWordInfo);
        }

        public void Hide()
        {
            this.radDropDownMenu.ClosePopup(RadPopupCloseReason.CloseCalled);
        }

        protected virtual void OnOpened(ContextMenuPlacementEventArgs e)
        {
            if (this.Opened != null)
            {
                this.Opened(this, e);
            }
        }

        protected virtual void OnShowing(ContextMenuEventArgs e)
        {
            if (this.Showing != null)
            {
                this.Showing(this, e);
            }
        }

        protected virtual void OnClosed(EventArgs e)
        {
            if (this.Closed != null)
            {
                this.Closed(this, e);
            }
        }

        private void ShowMenu(Point location, RadRichTextBox radRichTextBox, Telerik.WinForms.Documents.TextSearch.WordInfo incorrectWordInfo)
        {
            // Detaches commands from the previous items, recursively through sub-items, before
            // removing them.
            ClearMenuItems();

            this.radRichTextBox = radRichTextBox;
            // When the mini toolbar is disabled this stays null, so a later mouse close hides
            // nothing.
            this.selectionMiniToolBar = radRichTextBox.IsSelectionMiniToolBarEnabled ? radRichTextBox.SelectionMiniToolBar : null;

            IContextMenuContentBuilder contentBuilder = this.ContentBuilder ?? this.DefaultContentBuilder;
            // The builder's box and word info are overwritten on every show, before Construct
            // reads them.
            contentBuilder.RadRichTextBox = radRichTextBox;
            contentBuilder.IncorrectWordInfo = incorrectWordInfo;
            ContextMenuGroupCollection contextMenuGroupCollection = contentBuilder.Construct();

            ContextMenuEventArgs contextMenuEventArgs = new ContextMenuEventArgs(contextMenuGroupCollection);
            this.OnShowing(contextMenuEventArgs);

            // A cancelled Showing leaves the menu empty and unshown, because the previous items
            // were already cleared.
            if (contextMenuEventArgs.Cancel)
            {
                return;
            }

            // The groups are read back from the event args, so what Showing handlers left there is
            // what gets shown.
            this.FillItems(contextMenuEventArgs.ContextMenuGroupCollection);

            // The location is in the text box's client coordinates and is converted to screen
            // coordinates; with no items nothing is shown.
            if (this.radDropDownMenu.Items.Count > 0)
            {
                location = (Point)this.radRichTextBox.PointToScreen((System.Drawing.Point)location);
                this.radDropDownMenu.Show((int)location.X, (int)location.Y);
            }
        }

        private void FillItems(ContextMenuGroupCollection contextMenuGroupCollection)
        {
            if (contextMenuGroupCollection == null)
            {
                return;
            }

            // Null and empty groups are dropped first, so separators fall only between groups that
            // add items. For example, groups of 2, 0 and 3 items give 2 items, one separator, then
            // 3 items.
            ContextMenuGroupCollection nonEmptyMenuGroupCollection = new ContextMenuGroupCollection(contextMenuGroupCollection.Where(menuGroup =>
            {
                return menuGroup != null && menuGroup.Count > 0;
            }));

            for (int i = 0; i < nonEmptyMenuGroupCollection.Count; i++)
            {
                this.FillItems(nonEmptyMenuGroupCollection[i]);

                if (i < nonEmptyMenuGroupCollection.Count - 1)
                {
                    this.radDropDownMenu.Items.Add(new RadMenuSeparatorItem());
                }
            }
        }

        private void FillItems(ContextMenuGroup contextMenuGroup)
        {
            if (contextMenuGroup == null)
            {
                return;
            }

            using (IEnumerator<RadMenuItemBase> enumerator = contextMenuGroup.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    RadMenuItemBase menuItem = enumerator.Current;
                    this.radDropDownMenu.Items.Add(menuItem);

                    RichTextEditorContextMenuItem editorContextMenuItem = menuItem as RichTextEditorContextMenuItem;
                    if (editorContextMenuItem != null && editorContextMenuItem.Command != null)
                    {
                        // The enabled state comes from CanExecute, called with the item's own
                        // parameter when the item is added.
                        menuItem.Enabled = editorContextMenuItem.Command.CanExecute(editorContextMenuItem.CommandParameter);
                    }
                }
            }
        }

        private void radDropDownMenu_PopupClosing(object sender, RadPopupClosingEventArgs args)
        {
            if (args.CloseReason == RadPopupCloseReason.Mouse)
            {
                this.closeMiniToolBarOnClose = true;
            }
        }

        private void radDropDownMenu_DropDownOpened(object sender, EventArgs e)
        {
            // Reports the drop-down's own location once it has opened.
            this.OnOpened(new ContextMenuPlacementEventArgs((Point)((RadDropDownMenu)sender).Location));
        }

        private void radDropDownMenu_DropDownClosed(object sender, EventArgs e)
        {
            if (this.closeMiniToolBarOnClose && this.selectionMiniToolBar != null)
            {
                this.selectionMiniToolBar.Hide();
                this.closeMiniToolBarOnClose = false;
            }

            this.OnClosed(EventArgs.Empty);
            // Releases the text box reference until the next ShowMenu sets it again.
            this.radRichTextBox = null;
        }

        private void ClearMenuItems()
        {
            ClearItemsCommands(this.radDropDownMenu.Items);
            this.radDropDownMenu.Items.Clear();
        }

        /// <summary>
        /// Recurses into each item's sub-items, so commands on nested menu items are cleared as
        /// well.
        /// </summary>
        private static void ClearItemsCommands(RadItemOwnerCollection collection)
        {
            if (collection == null)
            {
                return;
            }

            foreach (RadMenuItemBase menuItem in collection)
            {
                RichTextEditorContextMenuItem richTextEditorMenuItem = menuItem as RichTextEditorContextMenuItem;

                if (richTextEditorMenuItem != null)
                {
                    richTextEditorMenuItem.Command = null;
                }

                ClearItemsCommands(menuItem.Items);
            }
        }
    }
}
