/*
 * Shows document styles as tiles in a list view, each tile carrying a drop-down with Modify and
 * Delete commands. StyleListView creates a StyleListViewElement, whose ShowDetails flag the visual
 * items read to decide whether to draw a style's preview image. Each StyleListViewVisualItem binds
 * to a StyleData object on Attach and listens to its PropertyChanged to refresh its text, image
 * and the Delete item's enabled state. It unhooks that listener on Detach or disposal. Menu clicks
 * travel up the element tree to the hosting StyleListView, which raises ModifyClicked or
 * DeleteClicked with the visual item as sender.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Telerik.WinControls.Layouts;
using Telerik.WinControls.Primitives;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinControls;
using System.Drawing;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs.Styles
{
    [ToolboxItem(false)]
    public class StyleListView : RadListView
    {
        /// <summary>
        /// Supplies the custom element that ShowDetails and the visual items' cast of Data.Owner to
        /// StyleListViewElement rely on.
        /// </summary>
        protected override RadListViewElement CreateListViewElement()
        {
            return new StyleListViewElement();
        }

        /// <summary>
        /// Forwards to the element's flag; the cast holds because CreateListViewElement returns a
        /// StyleListViewElement.
        /// </summary>
        public bool ShowDetails
        {
            get
            {
                return ((StyleListViewElement)this.ListViewElement).ShowDetails;
            }
            set
            {
                ((StyleListViewElement)this.ListViewElement).ShowDetails = value;
            }
        }

        #region Style item menu Events

        public event EventHandler ModifyClicked;
        /// <summary>
        /// Raised from a visual item's Modify menu item with that visual item, not the menu item,
        /// as sender, so handlers can reach the bound data through it.
        /// </summary>
        protected internal virtual void OnModifyClicked(object sender, EventArgs e)
        {
            if (this.ModifyClicked != null)
            {
                this.ModifyClicked(sender, e);
            }
        }

        public event EventHandler DeleteClicked;
        protected internal virtual void OnDeleteClicked(object sender, EventArgs e)
        {
            if (this.DeleteClicked != null)
            {
                this.DeleteClicked(sender, e);
            }
        }
        #endregion


        /// <summary>
        /// Reports the base RadListView type name so themes built for RadListView apply to this
        /// control.
        /// </summary>
        public override string ThemeClassName
        {
            get
            {
                return typeof(RadListView).FullName;
            }
        }
    }

    /// <summary>
    /// Element behind StyleListView; it holds the ShowDetails flag that each visual item reads in
    /// SynchronizeProperties.
    /// </summary>
    public class StyleListViewElement : RadListViewElement
    {
        bool showDetails;

        #region Public properties

        public bool ShowDetails
        {
            get
            {
                return showDetails;
            }
            set
            {
                this.showDetails = value;
            }
        }

        #endregion


        protected override Type ThemeEffectiveType
        {
            get
            {
                return typeof(RadListViewElement);
            }
        }
    }

    /// <summary>
    /// Tile for one StyleData: a split button stretched over the tile handles the selection click
    /// and the Modify/Delete drop-down, with the preview image above and the display name along the
    /// bottom.
    /// </summary>
    public class StyleListViewVisualItem : SimpleListViewVisualItem
    {
        LightVisualElement imageElement;
        LightVisualElement textElement;

        RadSplitButtonElement radSplitButton;
        RadMenuItem modifyMenuItem;
        RadMenuItem deleteMenuItem;

        #region Methods
        protected override void InitializeFields()
        {
            base.InitializeFields();
            // The name is drawn by textElement, so the item's own text drawing is turned off to
            // avoid painting it twice.
            this.DrawText = false;
        }

        protected override void CreateChildElements()
        {
            base.CreateChildElements();
            this.imageElement = new LightVisualElement();
            this.imageElement.StretchHorizontally = true;
            this.imageElement.StretchVertically = true;
            // The image and text children ignore the mouse but notify the parent, so clicks and
            // hover reach the item.
            this.imageElement.ShouldHandleMouseInput = false;
            this.imageElement.NotifyParentOnMouseInput = true;
            this.imageElement.TextImageRelation = TextImageRelation.ImageAboveText;
            this.imageElement.ImageAlignment = System.Drawing.ContentAlignment.MiddleCenter;

            this.textElement = new LightVisualElement();
            this.textElement.StretchHorizontally = true;
            this.textElement.StretchVertically = false;
            this.textElement.ShouldHandleMouseInput = false;
            this.textElement.NotifyParentOnMouseInput = true;
            this.textElement.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft;

            this.radSplitButton = new RadSplitButtonElement();
            // Hiding the action button and border leaves the arrow as the only visible part of the
            // stretched split button.
            this.radSplitButton.ActionButton.Visibility = ElementVisibility.Collapsed;
            this.radSplitButton.BorderElement.Visibility = ElementVisibility.Collapsed;
            this.radSplitButton.StretchHorizontally = true;
            this.radSplitButton.StretchVertically = true;

            this.radSplitButton.DropDownOpening += new CancelEventHandler(radSplitButton_DropDownOpening);
            this.radSplitButton.Click += radSplitButton_Click;

            this.modifyMenuItem = new RadMenuItem("Modify");
            this.modifyMenuItem.Click += new EventHandler(modifyMenuItem_Click);

            this.deleteMenuItem = new RadMenuItem("Delete");
            this.deleteMenuItem.Click += new EventHandler(deleteMenuItem_Click);

            this.radSplitButton.Items.Add(this.modifyMenuItem);
            this.radSplitButton.Items.Add(this.deleteMenuItem);


            this.Children.AddRange(this.radSplitButton, this.imageElement, this.textElement);
        }

        /// <summary>
        /// A click on the tile selects this item in the owning list view.
        /// </summary>
        void radSplitButton_Click(object sender, EventArgs e)
        {
            this.Data.Owner.SelectedItem = this.Data;
        }

        void radSplitButton_DropDownOpening(object sender, System.ComponentModel.CancelEventArgs e)
        {
            Point currentMousePosition = Control.MousePosition;
            // Opens the drop-down only when the mouse is over the arrow, so a click elsewhere on
            // the tile just selects the style.
            e.Cancel = !this.radSplitButton.ArrowButton.ContainsMouse;
        }

        void deleteMenuItem_Click(object sender, EventArgs e)
        {
            if (this.ElementTree != null)
            {
                // The element tree's control is the hosting StyleListView; the event is raised
                // there with this visual item as sender.
                StyleListView targetListView = this.ElementTree.Control as StyleListView;
                targetListView.OnDeleteClicked(this, e);
            }
        }

        void modifyMenuItem_Click(object sender, EventArgs e)
        {
            if (this.ElementTree != null)
            {
                StyleListView targetListView = this.ElementTree.Control as StyleListView;
                targetListView.OnModifyClicked(this, e);
            }
        }

        /// <summary>
        /// Binds to a StyleData item and subscribes to its changes; a style whose definition has no
        /// name gets no arrow or separator, leaving no place to open its menu from.
        /// </summary>
        public override void Attach(ListViewDataItem data, object context)
        {
            base.Attach(data, context);

            StyleData style = data.DataBoundItem as StyleData;
            style.PropertyChanged += new System.ComponentModel.PropertyChangedEventHandler(style_PropertyChanged);
            if (style.RealStyleDefinition.Name == null)
            {
                this.radSplitButton.ArrowButton.Visibility = ElementVisibility.Collapsed;
                this.radSplitButton.ButtonSeparator.Visibility = ElementVisibility.Collapsed;
            }
            else
            {
                this.radSplitButton.ArrowButton.Visibility = ElementVisibility.Visible;
                this.radSplitButton.ButtonSeparator.Visibility = ElementVisibility.Visible;
            }
        }

        /// <summary>
        /// Reads Data before base.Detach runs; removal matches the handler added in Attach because
        /// delegates to the same method on the same instance compare equal.
        /// </summary>
        public override void Detach()
        {
            StyleData style = this.Data.DataBoundItem as StyleData;
            style.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(style_PropertyChanged);
            base.Detach();
        }

        /// <summary>
        /// Disposal can happen while still attached, so the handler is removed here too; an item
        /// with no Data or with a bound item that is not a StyleData is skipped.
        /// </summary>
        protected override void DisposeUnmanagedResources()
        {
            base.DisposeUnmanagedResources();

            if (this.Data == null)
            {
                return;
            }
            StyleData style = this.Data.DataBoundItem as StyleData;
            if (style != null)
            {
                style.PropertyChanged -= new System.ComponentModel.PropertyChangedEventHandler(style_PropertyChanged);
            }
        }

        /// <summary>
        /// Any property change on the bound style re-reads every shown value and repaints; events
        /// arriving with no Data are ignored.
        /// </summary>
        void style_PropertyChanged(object sender, System.ComponentModel.PropertyChangedEventArgs e)
        {
            if (this.Data == null)
            {
                return;
            }
            this.SynchronizeProperties();
            this.Invalidate();
        }

        /// <summary>
        /// Shows the image only when the style has one and the owner's ShowDetails is set, sets the
        /// display name, and enables Delete only for custom styles.
        /// </summary>
        protected override void SynchronizeProperties()
        {
            base.SynchronizeProperties();
            StyleData style = this.Data.DataBoundItem as StyleData;

            if (style.Image != null && ((StyleListViewElement)this.Data.Owner).ShowDetails)
            {
                this.imageElement.Image = style.Image.Bitmap;
                this.imageElement.TextAlignment = System.Drawing.ContentAlignment.BottomLeft;
            }
            else
            {
                this.imageElement.Image = null;
                this.imageElement.TextAlignment = System.Drawing.ContentAlignment.MiddleLeft;
            }

            this.textElement.Text = style.DisplayName;
            this.deleteMenuItem.Enabled = style.RealStyleDefinition.IsCustom;
            
        }

        protected override Type ThemeEffectiveType
        {
            get
            {
                return typeof(SimpleListViewVisualItem);
            }
        }

        /// <summary>
        /// Puts the text at the bottom at its desired height and gives the rest above to the image.
        /// For a 100x80 content area with text wanting 20, the text is arranged at y 60 with height
        /// 20 and the image at y 0 with height 60. The size from the base call is discarded and
        /// finalSize is returned.
        /// </summary>
        protected override SizeF ArrangeOverride(SizeF finalSize)
        {
            SizeF i = base.ArrangeOverride(finalSize);

            RectangleF contentRect = this.GetClientRectangle(finalSize);

            this.textElement.Arrange(new RectangleF(contentRect.X, contentRect.Bottom - this.textElement.DesiredSize.Height,
                                                    contentRect.Width, this.textElement.DesiredSize.Height));

            this.imageElement.Arrange(new RectangleF(contentRect.X, contentRect.Y,
                                                    contentRect.Width, contentRect.Height - this.textElement.DesiredSize.Height));
            return finalSize;
        } 
        #endregion
    }
}
