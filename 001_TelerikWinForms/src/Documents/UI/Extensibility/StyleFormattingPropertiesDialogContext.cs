using System;
using System.ComponentModel;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    /// <summary>
    /// Represent a context for the styles dialogs. Use this context to customize operations
    /// related to the styles like inserting a new style and editing an existing style.
    /// </summary>
    public class StyleFormattingPropertiesDialogContext
    {
        /// <summary>
        /// Null unless set by an obsolete constructor; then GetShowInsertSymbolDialogAction falls
        /// back to the owner's insert symbol window.
        /// </summary>
        private readonly Action<Action<char, FontFamily>, FontFamily, RadRichTextBox> showInsertSymbolDialogAction;
        /// <summary>
        /// Null unless set by an obsolete constructor; Document then falls back to Owner.Document.
        /// </summary>
        private readonly RadDocument document;
        /// <summary>
        /// Null unless set by an obsolete constructor; StyleCollection then falls back to the
        /// owner's style repository.
        /// </summary>
        private readonly StyleCollection styleCollection;
        /// <summary>
        /// When non-null, every add and edit method hands its argument to this action and does no
        /// work of its own.
        /// </summary>
        private readonly Action<object> customStyleDefinitionAction;

        /// <summary>
        /// Gets the title that should be displayed by the dialog.
        /// </summary>
        public string DialogTitle { get; internal set; }
        
        /// <summary>
        /// Gets the style type that should be displayed by StyleInspector.
        /// </summary>
        public StyleType StyleType { get; private set; }

        /// <summary>
        /// Gets the real style definition. Use this style definition to edit.
        /// Do not use it to specify the properties for the new style definition.
        /// Instead, use the style definition returned for the StyleType given in the StyleInspector.
        /// </summary>
        public StyleDefinition RealStyleDefinition { get; internal set; }

        /// <summary>
        /// Gets the real list style. Use this list style to edit.
        /// Do not use it to specify the properties for the new list style.
        /// Instead, use the list style NewListStyle.
        /// </summary>
        public ListStyle RealListStyle { get; internal set; }

        /// <summary>
        /// Gets the document that will be changed.
        /// </summary>
        /// <remarks>
        /// The document property is public since Q2 2015. 
        /// When the constructors that do not have this as a parameter are called, 
        /// it is calculated from the current active editor.
        /// When the constructors that do have this as a parameter are called, 
        /// it is the one passed as parameter.
        /// This property is generally used to make style changes to the non-active editors. 
        /// </remarks>
        public RadDocument Document
        {
            get
            {
                // With no document given, Owner is read here, so Owner must be non-null.
                if (this.document != null)
                {
                    return this.document;
                }
                return this.Owner.Document;
            }
        }

        /// <summary>
        /// Gets the style collection that should be used for modification. 
        /// </summary>
        /// <remarks>
        /// The styleCollection property is public since Q2 2015. 
        /// When the constructors that do not have this as a parameter are called, 
        /// it is the style collection of the document Document.
        /// When the constructors that do have this as a parameter are called, 
        /// it is the style collection of the document passed as parameter.
        /// This property is generally used to make style changes to non-active editors. 
        /// </remarks>
        public StyleCollection StyleCollection
        {
            get
            {
                if (this.styleCollection != null)
                {
                    return this.styleCollection;
                }
                // Falls back to Owner.Document, not to Document, so the two properties can differ
                // only when a document was passed in.
                return this.Owner.Document.StyleRepository;
            }
        }

        /// <summary>
        /// Gets the RadRichTextBox editor on which an operation is called.
        /// </summary>
        public RadRichTextBox Owner { get; internal set; }

        /// <summary>
        /// Represent an action used for custom style editing. Use EditStyleDefinition and EditListStyle instead.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]        
        [Obsolete("Use AddStyleDefinition, EditStyleDefinition or AddListStyle, EditListStyle instead.")]
        public Action<object> CustomStyleDefinitionAction
        {
            get
            {
                return this.customStyleDefinitionAction;
            }
        }


        /// <summary>
        /// Gets the editStyleDefinitionAction.
        /// </summary>
        [Obsolete("Use AddStyleDefinition, EditStyleDefinition or AddListStyle, EditListStyle instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]        
        public Action<object> EditCustomStyleDefinition
        {
            get;
            internal set;
        }
        
        /// <summary>
        /// Creates new instance of the class <see cref="StyleFormattingPropertiesDialogContext"/>.
        /// </summary>
        [Obsolete("Use one of the other constructors instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]        
        public StyleFormattingPropertiesDialogContext(string dialogTitle, Action<object> customStyleDefinitionAction,
            RadDocument document, Action<Action<char, FontFamily>, FontFamily, RadRichTextBox> showInsertSymbolDialogAction,
            RadRichTextBox owner)
            : this(dialogTitle, owner)
        {
            this.customStyleDefinitionAction = customStyleDefinitionAction;
            // document is dereferenced here, so passing null throws instead of falling back to the
            // owner's document.
            this.styleCollection = document.StyleRepository;
            this.document = document;
            this.showInsertSymbolDialogAction = showInsertSymbolDialogAction;
        }

        /// <summary>
        /// Gets the showInsertSymbolDialogAction.
        /// </summary>
        [Obsolete("Use GetShowInsertSymbolDialogAction method instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]        
        public Action<Action<char, FontFamily>, FontFamily, RadRichTextBox> ShowInsertSymbolDialogAction
        {
            get
            {
                return this.showInsertSymbolDialogAction;
            }
        }

        /// <summary>
        /// Creates new instance of the class <see cref="StyleFormattingPropertiesDialogContext"/>.
        /// </summary>
        [Obsolete("Use one of the other constructors instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public StyleFormattingPropertiesDialogContext(string dialogTitle, StyleDefinition realStyleDefinition,
            Action<object> customStyleDefinitionAction, RadDocument document,
            Action<Action<char, FontFamily>, FontFamily, RadRichTextBox> showInsertSymbolDialogAction,
            RadRichTextBox owner)
            : this(dialogTitle, realStyleDefinition, owner)
        {
            this.customStyleDefinitionAction = customStyleDefinitionAction;
            this.styleCollection = document.StyleRepository;
            this.document = document;
            this.showInsertSymbolDialogAction = showInsertSymbolDialogAction;
        }

        /// <summary>
        /// Creates new instance of the class <see cref="StyleFormattingPropertiesDialogContext"/>.
        /// </summary>
        [Obsolete("Use one of the other constructors instead.")]
        [EditorBrowsable(EditorBrowsableState.Never)]        
        public StyleFormattingPropertiesDialogContext(string dialogTitle, ListStyle realListStyle,
            Action<object> customStyleDefinitionAction, RadDocument document,
            Action<Action<char, FontFamily>, FontFamily, RadRichTextBox> showInsertSymbolDialogAction,
            RadRichTextBox owner)
            : this(dialogTitle, realListStyle, owner)
        {
            this.customStyleDefinitionAction = customStyleDefinitionAction;
            this.styleCollection = document.StyleRepository;
            this.document = document;
            this.showInsertSymbolDialogAction = showInsertSymbolDialogAction;
        }

        /// <summary>
        /// Creates new instance of the class <see cref="StyleFormattingPropertiesDialogContext"/>.
        /// </summary>
        public StyleFormattingPropertiesDialogContext(string dialogTitle, StyleType styleType, RadRichTextBox owner)
            : this(dialogTitle, owner)
        {
            this.StyleType = styleType;
        }

        /// <summary>
        /// Creates new instance of the class <see cref="StyleFormattingPropertiesDialogContext"/> 
        /// used for creating new styles.
        /// </summary>
        public StyleFormattingPropertiesDialogContext(string dialogTitle, RadRichTextBox owner)
        {
            this.DialogTitle = dialogTitle;
            this.Owner = owner;
        }

        /// <summary>
        /// Creates new instance of the class <see cref="StyleFormattingPropertiesDialogContext"/>
        /// used for editing styles.
        /// </summary>
        public StyleFormattingPropertiesDialogContext(string dialogTitle, StyleDefinition realStyleDefinition, RadRichTextBox owner)
            : this(dialogTitle, owner)
        {
            this.RealStyleDefinition = realStyleDefinition;
        }

        /// <summary>
        /// Creates new instance of the class <see cref="StyleFormattingPropertiesDialogContext"/>
        /// used for editing list styles.
        /// </summary>
        public StyleFormattingPropertiesDialogContext(string dialogTitle, ListStyle realListStyle, RadRichTextBox owner)
            : this(dialogTitle, owner)
        {
            this.RealListStyle = realListStyle;
        }

        /// <summary>
        /// Manually add a new style.
        /// Used only when the method InsertNewStyle is present.
        /// In this case InsertNewStyle will be used only for showing the dialog and 
        /// AddStyleDefinition should be used for the manually style addition.
        /// </summary>
        /// <remarks>
        /// If the CustomStyleDefinitionAction property is set this method invokes the action of the CustomStyleDefinitionAction property.
        /// </remarks>
        public virtual void AddStyleDefinition(StyleDefinition style)
        {
            // A custom action replaces the default behaviour entirely; the style is neither copied
            // nor added to any repository.
            if (this.customStyleDefinitionAction != null)
            {
                this.customStyleDefinitionAction.Invoke(style);
            }
            else
            {
                // The copy is what gets added, so later changes to the argument do not reach the
                // repository.
                var newStyle = new StyleDefinition(style);
                if (style.LinkedStyle != null)
                {
                    // Renames the caller's linked style, not the copy's, so the name must be set
                    // before the copy below is made for it.
                    style.LinkedStyle.Name = string.Format("{0}Char", style.Name);
                    // If the copy already carries a linked style, it keeps the one taken before
                    // the rename.
                    if (newStyle.LinkedStyle == null)
                    {
                        newStyle.LinkedStyle = new StyleDefinition(style.LinkedStyle);
                    }
                }

                // A style without a name is silently not added.
                if (!string.IsNullOrEmpty(newStyle.Name))
                {
                    // Adds to Owner.Document even when a different document was passed in through
                    // a constructor.
                    this.Owner.Document.StyleRepository.Add(newStyle);
                    this.Owner.ChangeStyleNameToActiveEditor(newStyle.Name);
                }
            }
        }

        /// <summary>
        /// Manually edit an existing style.
        /// Used only when the method EditStyle is present.
        /// In this case EditStyle will be used only for showing the dialog and 
        /// EditStyleDefinition should be used for the manually style editing.
        /// </summary>
        /// <remarks>
        /// If the CustomStyleDefinitionAction property is set this method invokes the action of the CustomStyleDefinitionAction property.
        /// </remarks>
        public virtual void EditStyleDefinition(StyleDefinition style)
        {
            if (this.customStyleDefinitionAction != null)
            {
                this.customStyleDefinitionAction.Invoke(style);
            }
            else
            {
                // RealStyleDefinition must be set, which only the editing constructor and the
                // obsolete editing constructor do.
                this.RealStyleDefinition.CopyPropertiesFrom(style);
                this.RealStyleDefinition.CopyConditionalTableStyles(style);
                this.RealStyleDefinition.DisplayName = style.DisplayName;
                this.RealStyleDefinition.BasedOnName = style.BasedOnName;
                this.RealStyleDefinition.NextStyleName = style.NextStyleName;

                // Only the properties are copied; RealStyleDefinition.LinkedStyle must already
                // exist when the edited style has a linked one.
                if (style.LinkedStyle != null)
                {
                    this.RealStyleDefinition.LinkedStyle.CopyPropertiesFrom(style.LinkedStyle);
                }

                // No reason to set this for table styles because the numbering and tables always have IsPrimary == true and cannot be changed.
                if (style.Type != StyleType.Table && style.Type != StyleType.Numbering)
                {
                    this.RealStyleDefinition.IsPrimary = style.IsPrimary;
                }
                // Raising the change makes the editor redraw content that uses the edited style.
                this.Owner.Document.RaisePresentationAndContentChange(true);
                this.Owner.UpdateEditorLayoutCommandCallback();
            }
        }

        /// <summary>
        /// Manually add a new ListStyle.
        /// Used only when the method InsertNewStyle is present.
        /// In this case InsertNewStyle will be used only for showing the dialog and 
        /// AddListStyle should be used for the manually list style addition.
        /// </summary>
        /// <remarks>
        /// If the CustomStyleDefinitionAction property is set this method invokes the action of the CustomStyleDefinitionAction property.
        /// </remarks>
        public virtual void AddListStyle(ListStyle listStyle)
        {
            if (this.customStyleDefinitionAction != null)
            {
                this.customStyleDefinitionAction.Invoke(listStyle);
            }
            else
            {
                // A null list style is ignored rather than added.
                if (listStyle != null)
                {
                    this.Owner.Document.AddCustomListStyle(listStyle);
                }
            }
        }

        /// <summary>
        /// Manually edit an existing list style.
        /// Used only when the method EditStyle is present.
        /// In this case EditStyle will be used only for showing the dialog and 
        /// EditListStyle should be used for the manually list style editing.
        /// </summary>
        /// <remarks>
        /// If the CustomStyleDefinitionAction property is set this method invokes the action of the CustomStyleDefinitionAction property.
        /// </remarks>
        public virtual void EditListStyle(ListStyle listStyle)
        {
            if (this.customStyleDefinitionAction != null)
            {
                this.customStyleDefinitionAction.Invoke(listStyle);
            }
            else
            {
                // The real list style is found by ID in Document, which may differ from the
                // owner's document.
                ListStyle realListStyle = this.Document.ListManager.GetListStyleById(listStyle.ID);
                if (realListStyle != null)
                {
                    string displayName = listStyle.StyleLink;
                    // Example: if StripString drops spaces, a display name "My List" yields the
                    // name "MyList".
                    string name = TelerikUtils.StripString(displayName);
                    StyleDefinition linkedStyleDefinition = this.Document.StyleRepository.GetValueOrNull(realListStyle.StyleLink, true);
                    ListStyle numListStyle = this.Document.ListManager.GetListSyleByNumStyleLink(realListStyle.StyleLink);

                    // The rename happens only when both the linked style and the list style
                    // referring to it exist, so the names stay in step.
                    if (linkedStyleDefinition != null && numListStyle != null)
                    {
                        linkedStyleDefinition.Name = name;
                        linkedStyleDefinition.DisplayName = displayName;

                        numListStyle.NumStyleLink = name;
                        realListStyle.StyleLink = name;
                        realListStyle.NumStyleLink = listStyle.NumStyleLink;
                    }

                    realListStyle.IsDefault = listStyle.IsDefault;

                    // Walks the real style's levels and indexes the edited style's levels by the
                    // same index, so the edited style needs at least as many levels.
                    for (int i = 0; i < realListStyle.Levels.Count; i++)
                    {
                        realListStyle.Levels[i].HangingIndent = listStyle.Levels[i].HangingIndent;
                        realListStyle.Levels[i].Indent = listStyle.Levels[i].Indent;
                        realListStyle.Levels[i].LevelText = listStyle.Levels[i].LevelText;
                        realListStyle.Levels[i].NumberingFormat = listStyle.Levels[i].NumberingFormat;
                        realListStyle.Levels[i].StartingIndex = listStyle.Levels[i].StartingIndex;
                        realListStyle.Levels[i].StyleName = listStyle.Levels[i].StyleName;
                        realListStyle.Levels[i].SpanProperties.CopyPropertiesFrom(listStyle.Levels[i].SpanProperties);
                    }
                }
                // Refreshes Owner.Document even when the list style was found in another document.
                this.Owner.Document.RaisePresentationAndContentChange(true);
                this.Owner.UpdateEditorLayoutCommandCallback();
            }
        }

        /// <summary>
        /// Gets the action for showing the insert symbol dialog. The action takes three parameters: 
        /// 1. Action which provides the font family and the symbol selected from the user to be used by the calling class.
        /// 2. Default font family to be passed to the insert symbol dialog.
        /// 3. The editor which should show the dialog.
        /// If you want to customize the showing of the dialog, use this action.
        /// If this action is not provided the dialog will be shown using the currently active editor and
        /// the inner implementation of the dialog.
        /// </summary>
        public virtual Action<Action<char, FontFamily>, FontFamily, RadRichTextBox> GetShowInsertSymbolDialogAction()
        {
            if (this.showInsertSymbolDialogAction != null)
            {
                return this.showInsertSymbolDialogAction;
            }

            // Used when no custom action was given; requires Owner to be set.
            return this.Owner.InsertSymbolWindow.Show;
        }

        /// <summary>
        /// Gets an empty not initialized style definition according the given StyleType.
        /// Use this style definition to specify the properties for the new style definition.
        /// </summary>
        public virtual StyleDefinition GetStyle(StyleType styleType)
        {
            switch (styleType)
            {
                case StyleType.Character:                   
                    return this.GetCharacterStyle();
                case StyleType.Paragraph:                   
                    return this.GetParagraphStyle();
                case StyleType.Table:                   
                    return this.GetTableStyle();
                // Types without a dedicated getter get only the basic name and flags.
                default:
                    return this.GetInitialStyle(styleType);
            }
        }

        private StyleDefinition GetInitialStyle(StyleType styleType)
        {
            // The next free name is taken from Owner.Document's repository, not from
            // StyleCollection.
            string displayName = TelerikUtils.GetNextStyleName(this.Owner.Document.StyleRepository);
            string name = TelerikUtils.StripString(displayName);
            var styleDefinition = new StyleDefinition(styleType);
            styleDefinition.Name = name;
            styleDefinition.DisplayName = displayName;

            styleDefinition.IsCustom = true;
            styleDefinition.IsDefault = false;
            // Zero sorts the new style first by UI priority; table styles override this with 100.
            styleDefinition.UIPriority = 0;
            return styleDefinition;
        }

        /// <summary>
        /// Gets an empty not initialized character style.
        /// </summary>
        public virtual StyleDefinition GetCharacterStyle()
        {
            StyleDefinition style = this.GetInitialStyle(StyleType.Character);
            return style;
        }

        /// <summary>
        /// Gets an empty not initialized paragraph style.
        /// </summary>
        public virtual StyleDefinition GetParagraphStyle()
        {
            StyleDefinition style = this.GetInitialStyle(StyleType.Paragraph);
            style.BasedOnName = RadDocumentDefaultStyles.NormalStyleName;
            return style;
        }

        /// <summary>
        /// Gets an empty not initialized linked style.
        /// </summary>
        public virtual StyleDefinition GetLinkedStyle()
        {
            StyleDefinition style = this.GetInitialStyle(StyleType.Paragraph);

            StyleDefinition characterStyle = new StyleDefinition(StyleType.Character);
            // Same "<name>Char" convention that AddStyleDefinition uses when renaming a linked
            // style.
            characterStyle.Name = style.Name + "Char";
            style.LinkedStyle = characterStyle;

            return style;
        }

        /// <summary>
        /// Gets an empty not initialized table style.
        /// </summary>
        public virtual StyleDefinition GetTableStyle()
        {
            StyleDefinition style = this.GetInitialStyle(StyleType.Table);
            style.UIPriority = 100;
            style.BasedOnName = RadDocumentDefaultStyles.DefaultNormalTableStyleName;

            // A new table style starts with no spacing after paragraphs and single automatic line
            // spacing.
            style.ParagraphProperties.SpacingAfter = 0;
            style.ParagraphProperties.LineSpacing = 1;
            style.ParagraphProperties.LineSpacingType = LineSpacingType.Auto;

            return style;
        }

        /// <summary>
        /// Gets a list style initialized with the NumberedParenthesis list style.
        /// </summary>
        public virtual ListStyle GetListStyle()
        {
            var listStyle = new ListStyle(Lists.DefaultListStyles.NumberedParenthesis);
            // The list style is linked by the next free style name so it does not clash with
            // existing styles.
            listStyle.StyleLink = TelerikUtils.GetNextStyleName(this.Owner.Document.StyleRepository);

            return listStyle;
        }
    }
}
