using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    /// <summary>
    /// Represents the context (properties and methods) for the Paragraph Properties dialog.
    /// </summary>
    public class ParagraphPropertiesDialogContext
    {
        /// <summary>
        /// Gets the paragraph attributes (shared for ParagraphStyles and for direct formatting).
        /// </summary>
        /// <value>The paragraph attributes.</value>
        public StyleDefinition StyleInfo
        {
            // Holds the values the dialog edits; they take effect only when ApplyPropCallback is
            // called with them.
            get;
            internal set;
        }

        /// <summary>
        /// Gets the apply property members.
        /// </summary>
        /// <value>The apply property members.</value>
        public Action<StyleDefinition> ApplyPropCallback
        {
            // Invoked by the dialog to apply the edited definition; the context does not apply
            // anything by itself.
            get;
            internal set;
        }

        /// <summary>
        /// Gets the open tab stops dialog action.
        /// </summary>
        /// <value>The open tab stops dialog.</value>
        public Action ShowTabStopsPropertiesDialogCallback
        {
            // Lets the dialog open the tab stops dialog without knowing how the owner builds it.
            get;
            internal set;
        }

        /// <summary>
        /// Gets the owner.
        /// </summary>
        /// <value>The owner.</value>
        public RadRichTextBox Owner
        {
            get;
            internal set;
        }

        /// <summary>
        /// Creates the specified context.
        /// </summary>
        /// <param name="styleInfo">The style info.</param>
        /// <param name="applyPropCallback">The apply prop callback.</param>
        /// <param name="showTabStopsPropertiesDialogCallback">The open tab stops dialog callback.</param>
        /// <param name="owner">The owner.</param>
        public ParagraphPropertiesDialogContext(
            StyleDefinition styleInfo,
            Action<StyleDefinition> applyPropCallback,
            Action showTabStopsPropertiesDialogCallback,
            RadRichTextBox owner)
        {
            this.StyleInfo = styleInfo;
            this.ApplyPropCallback = applyPropCallback;
            this.ShowTabStopsPropertiesDialogCallback = showTabStopsPropertiesDialogCallback;
            this.Owner = owner;
        }
    }
}
