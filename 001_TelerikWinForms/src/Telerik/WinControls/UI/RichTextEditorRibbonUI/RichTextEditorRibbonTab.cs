using System;
using System.ComponentModel;
using Telerik.WinControls.UI;

namespace Telerik.WinControls.UI.RichTextEditorRibbonUI
{
    /// <summary>
    /// Represents the tab in the Ribbon UI.
    /// </summary>
    public class RichTextEditorRibbonTab : RibbonTab
    {
        /// <summary>
        /// Gets the collection with the items in this tab.
        /// </summary>
        [System.ComponentModel.DesignerSerializationVisibility(System.ComponentModel.DesignerSerializationVisibility.Content)]
        [RadNewItemAttribute("Add New Group...", true, false, false)]
        [Editor("Telerik.WinControls.UI.Design.RadItemCollectionEditor, Telerik.WinControls.UI.Design, Version=2015.2.623.40, Culture=neutral, PublicKeyToken=5bb2a467cbec794e", typeof(System.Drawing.Design.UITypeEditor))]
        [Browsable(false)]
        public override global::Telerik.WinControls.RadItemOwnerCollection Items
        {
            // Hidden from the property grid, but the designer still serializes the groups held
            // here because of the Content visibility attribute.
            get
            {
                return base.Items;
            }
        }

        /// <summary>
        /// Gets a value that indicates that this tab is available in a contextual group.
        /// </summary>
        protected internal override bool CanBeAddedToContextualGroup
        {
            get
            {
                // Always false, so this tab can never be placed inside a contextual group.
                return false;
            }
        }
        /// <summary>
        /// When overridden in a derived class returns the actual type
        /// that is used to calculate the theme element
        /// </summary>
        protected override Type ThemeEffectiveType
        {
            get
            {
                // Themes resolve as for a plain RibbonTab, so this tab takes the standard tab look
                // without theme entries of its own.
                return typeof(RibbonTab);
            }
        }
    }
}
