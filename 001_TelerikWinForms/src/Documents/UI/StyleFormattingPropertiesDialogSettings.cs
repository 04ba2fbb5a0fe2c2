/*
 * Tells the style formatting properties dialog what it should do: create a new style, edit an
 * existing style definition, or edit a list style. Each public constructor fills a different mix
 * of the five read-only properties through the single private constructor. Callers can tell the
 * modes apart from those properties.
 */
namespace Telerik.WinForms.Documents.UI
{
    using System.ComponentModel;
    using Telerik.WinForms.Documents.Model.Styles;

    public class StyleFormattingPropertiesDialogSettings
    {
        /// <summary>
        /// Sets no style type or style, so the dialog gets only the create flag.
        /// </summary>
        public StyleFormattingPropertiesDialogSettings(bool createNew)
            : this(createNew, false, StyleType.Unknown, null, null)
        {
        }

        /// <summary>
        /// Creates a new style of the given type.
        /// </summary>
        public StyleFormattingPropertiesDialogSettings(StyleType styleType)
            : this(true, false, styleType, null, null)
        {
        }

        /// <summary>
        /// Edits an existing style definition, with CreateNew false and StyleType Unknown.
        /// </summary>
        public StyleFormattingPropertiesDialogSettings(Telerik.WinForms.Documents.Model.Styles.StyleDefinition styleDefinition)
            : this(false, false, StyleType.Unknown, styleDefinition, null)
        {
        }

        /// <summary>
        /// Edits a list style, with IsListStyle set and no style definition.
        /// </summary>
        public StyleFormattingPropertiesDialogSettings(Model.ListStyle listStyle)
            : this(false, true, StyleType.Unknown, null, listStyle)
        {
        }

        /// <summary>
        /// Like the list style constructor, but lets the caller set CreateNew as well.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [System.Obsolete("Use the constructor with StyleType instead.")]
        public StyleFormattingPropertiesDialogSettings(bool createNew, Model.ListStyle listStyle)
            : this(createNew, true, StyleType.Unknown, null, listStyle)
        {
        }

        private StyleFormattingPropertiesDialogSettings(bool createNew, bool isListStyle, StyleType styleType, StyleDefinition styleDefinition, Model.ListStyle listSyle)
        {
            this.CreateNew = createNew;
            this.StyleDefinition = styleDefinition;
            this.IsListStyle = isListStyle;
            this.ListStyle = listSyle;
            this.StyleType = styleType;
        }

        public bool CreateNew { get; private set; }
        public bool IsListStyle { get; private set; }
        public StyleDefinition StyleDefinition { get; private set; }
        public Model.ListStyle ListStyle { get; private set; }
        public StyleType StyleType { get; private set; }
    }
}
