/*
 * Builds a two-tab ribbon whose buttons and lists send user actions to an associated
 * RadRichTextEditor, and shows the editor's formatting on toggle buttons and drop-down lists.
 * Setting AssociatedRichTextEditor subscribes to the editor's DocumentChanged and, through
 * BindCommands, to the state-change events of its command objects. Those handlers update the
 * controls through Select and ShowAlignment. The shared updating flag is raised while the ribbon
 * changes list selections itself, so the lists' SelectedIndexChanged handlers do not send that
 * change back to the editor as a command. Every button action goes through Run, which does nothing
 * while no editor is associated.
 */
using System;
using System.ComponentModel;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinControls.UI.RichTextEditorRibbonUI;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.RichTextBoxCommands;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinControls.UI
{
    /// <summary>
    /// The ribbon of a RadRichTextEditor: a Home tab (Clipboard, Font, Paragraph, Styles, Editing) and an Insert tab
    /// (Pages, Tables, Illustrations, Links, Comments, Text, Header &amp; Footer). Its buttons run the associated
    /// editor's commands and dialogs, and its toggle buttons, font lists and style list follow the editor's
    /// current formatting. Tabs, groups and items can be removed by their texts before the ribbon is shown.
    /// </summary>
    [Designer(DesignerConsts.RichTextEditorRibbonBarDesignerString)]
    public class RichTextEditorRibbonBar : RadRibbonBar
    {
        /// <summary>
        /// Point sizes for the size list. Each item's value is the size boxed as a double, so
        /// FontSizeChanged must pass a double for object.Equals in Select to find it.
        /// </summary>
        private static readonly int[] FontSizes = { 8, 9, 10, 11, 12, 14, 16, 18, 20, 22, 24, 26, 28, 36, 48, 72 };

        private RadRichTextEditor associatedRichTextEditor;
        /// <summary>
        /// The command set whose events are currently subscribed. BindCommands unsubscribes from
        /// this exact instance before subscribing to a new one.
        /// </summary>
        private RichTextBoxCommands boundCommands;
        private BuiltInStylesVersion builtInStylesVersion = BuiltInStylesVersion.Office2013;
        private RadDropDownListElement fontFamilyList;
        private RadDropDownListElement fontSizeList;
        private RadDropDownListElement styleList;
        private RadToggleButtonElement boldButton;
        private RadToggleButtonElement italicButton;
        private RadToggleButtonElement underlineButton;
        private RadToggleButtonElement bulletsButton;
        private RadToggleButtonElement numberingButton;
        private RadToggleButtonElement[] alignmentButtons;
        /// <summary>
        /// True while the ribbon itself sets list selections; RunFromList and the size handler
        /// ignore selection changes while it is set.
        /// </summary>
        private bool updating;

        /// <summary>
        /// The tabs are built here, before any editor can be associated. LoadStyles dereferences
        /// styleList without a check, so the Home tab must exist before AssociatedRichTextEditor is
        /// set.
        /// </summary>
        public RichTextEditorRibbonBar()
        {
            this.CommandTabs.Add(this.CreateHomeTab());
            this.CommandTabs.Add(this.CreateInsertTab());
            ((RibbonTab)this.CommandTabs[0]).IsSelected = true;
        }

        /// <summary>The editor whose commands the ribbon runs and whose formatting it shows.</summary>
        [DefaultValue(null)]
        public RadRichTextEditor AssociatedRichTextEditor
        {
            get
            {
                return this.associatedRichTextEditor;
            }
            set
            {
                // Reassigning the same editor returns early, so DocumentChanged and the command
                // events are not subscribed twice.
                if (this.associatedRichTextEditor == value)
                {
                    return;
                }

                // Detaches from the old editor first, so its events no longer update this ribbon.
                if (this.associatedRichTextEditor != null)
                {
                    this.associatedRichTextEditor.DocumentChanged -= this.Editor_DocumentChanged;
                    this.BindCommands(null);
                }

                this.associatedRichTextEditor = value;
                if (value != null)
                {
                    value.DocumentChanged += this.Editor_DocumentChanged;
                    this.BindCommands(value.Commands);
                }

                // Runs also when value is null, which leaves the style list empty.
                this.LoadStyles();
            }
        }

        /// <summary>
        /// The set of built-in table styles (Office 2010 or 2013) a table style gallery of this ribbon offers; the
        /// Home and Insert tabs hold no table style gallery.
        /// </summary>
        [DefaultValue(BuiltInStylesVersion.Office2013)]
        public BuiltInStylesVersion BuiltInStylesVersion
        {
            get { return this.builtInStylesVersion; }
            set { this.builtInStylesVersion = value; }
        }

        private RichTextEditorRibbonTab CreateHomeTab()
        {
            RichTextEditorRibbonTab tab = new RichTextEditorRibbonTab { Text = "Home" };

            RadRibbonBarGroup clipboard = CreateGroup("Clipboard",
                this.CreateButton("Paste", c => c.PasteCommand.Execute(null)),
                this.CreateButton("Cut", c => c.CutCommand.Execute(null)),
                this.CreateButton("Copy", c => c.CopyCommand.Execute(null)));
            clipboard.Orientation = Orientation.Vertical;
            tab.Items.Add(clipboard);

            // Text and value of each item are both the display name. ChangeFontFamilyCommand
            // therefore receives that name through RunFromList, and FontFamilyChanged selects by
            // it.
            this.fontFamilyList = CreateList(140);
            foreach (FontFamilyInfo family in FontManager.GetRegisteredFonts())
            {
                this.fontFamilyList.Items.Add(new RadListDataItem(family.DisplayName, family.DisplayName));
            }

            this.fontFamilyList.SelectedIndexChanged += (s, e) => this.RunFromList(this.fontFamilyList, c => c.ChangeFontFamilyCommand);
            this.fontSizeList = CreateList(50);
            foreach (int size in FontSizes)
            {
                this.fontSizeList.Items.Add(new RadListDataItem(size.ToString(), (double)size));
            }

            // Not routed through RunFromList because the value needs converting: the selected
            // point size is turned into DIPs and rounded before ChangeFontSizeCommand runs. The
            // guards match those in RunFromList.
            this.fontSizeList.SelectedIndexChanged += (s, e) =>
            {
                if (!this.updating && this.fontSizeList.SelectedValue != null && this.associatedRichTextEditor != null)
                {
                    this.associatedRichTextEditor.Commands.ChangeFontSizeCommand.Execute(Math.Round(Unit.PointToDip((double)this.fontSizeList.SelectedValue)));
                }
            };
            // These fields must be set before BindCommands runs, since ToggleButtons reads them.
            this.boldButton = this.CreateToggle("Bold", c => c.ToggleBoldCommand);
            this.italicButton = this.CreateToggle("Italic", c => c.ToggleItalicCommand);
            this.underlineButton = this.CreateToggle("Underline", c => c.ToggleUnderlineCommand);
            RadRibbonBarGroup font = CreateGroup("Font",
                CreateRow(this.fontFamilyList, this.fontSizeList,
                    this.CreateButton("Grow Font", c => c.IncrementFontSizeCommand.Execute(null)),
                    this.CreateButton("Shrink Font", c => c.DecrementFontSizeCommand.Execute(null)),
                    this.CreateEditorButton("Clear Formatting", e => e.ClearFormatting())),
                CreateRow(this.boldButton, this.italicButton, this.underlineButton,
                    this.CreateEditorButton("Strikethrough", e => e.ToggleStrikethrough()),
                    this.CreateEditorButton("Subscript", e => e.ToggleSubscript()),
                    this.CreateEditorButton("Superscript", e => e.ToggleSuperscript())));
            font.Orientation = Orientation.Vertical;
            // The group's dialog launcher opens the font properties dialog through Run.
            this.AddDialogButton(font, e => e.ShowFontPropertiesDialog());
            tab.Items.Add(font);

            this.bulletsButton = this.CreateToggle("Bullets", c => c.ToggleBulletsCommand);
            this.numberingButton = this.CreateToggle("Numbering", c => c.ToggleNumberedCommand);
            // Each alignment button holds its alignment in Tag, which ShowAlignment compares
            // against.
            this.alignmentButtons = new[]
            {
                this.CreateAlignmentButton("Align Left", RadTextAlignment.Left),
                this.CreateAlignmentButton("Center", RadTextAlignment.Center),
                this.CreateAlignmentButton("Align Right", RadTextAlignment.Right),
                this.CreateAlignmentButton("Justify", RadTextAlignment.Justify),
            };
            // The second row is the four alignment buttons followed by the Show/Hide button,
            // joined by Concat into one item array.
            RadRibbonBarGroup paragraph = CreateGroup("Paragraph",
                CreateRow(this.bulletsButton, this.numberingButton,
                    this.CreateButton("Decrease Indent", c => c.DecrementParagraphLeftIndentCommand.Execute(null)),
                    this.CreateButton("Increase Indent", c => c.IncrementParagraphLeftIndentCommand.Execute(null))),
                CreateRow(this.alignmentButtons.Concat(new RadItem[] { this.CreateEditorButton("Show/Hide \u00B6", e => e.ToggleFormattingSymbols()) }).ToArray()));
            paragraph.Orientation = Orientation.Vertical;
            this.AddDialogButton(paragraph, e => e.ShowParagraphPropertiesDialog());
            tab.Items.Add(paragraph);

            this.styleList = CreateList(140);
            // Item values are style names set by LoadStyles, and they are passed unchanged to
            // ChangeStyleNameCommand.
            this.styleList.SelectedIndexChanged += (s, e) => this.RunFromList(this.styleList, c => c.ChangeStyleNameCommand);
            RadRibbonBarGroup styles = CreateGroup("Styles", this.styleList);
            this.AddDialogButton(styles, e => e.ShowManageStylesDialog());
            tab.Items.Add(styles);

            // Find and Replace both open the same find-and-replace dialog.
            RadRibbonBarGroup editing = CreateGroup("Editing",
                this.CreateEditorButton("Find", e => e.ShowFindReplaceDialog()),
                this.CreateEditorButton("Replace", e => e.ShowFindReplaceDialog()),
                this.CreateEditorButton("Select All", e => e.Document.Selection.SelectAll()));
            editing.Orientation = Orientation.Vertical;
            tab.Items.Add(editing);
            return tab;
        }

        private RichTextEditorRibbonTab CreateInsertTab()
        {
            RichTextEditorRibbonTab tab = new RichTextEditorRibbonTab { Text = "Insert" };
            tab.Items.Add(CreateGroup("Pages", this.CreateEditorButton("Page Break", e => e.InsertPageBreak())));
            tab.Items.Add(CreateGroup("Tables", this.CreateEditorButton("Table", e => e.ShowInsertTableDialog())));
            // The picture command is constructed on the editor's RichTextBoxElement at click time
            // rather than taken from the Commands set.
            tab.Items.Add(CreateGroup("Illustrations",
                this.CreateEditorButton("Picture", e => new InsertPictureCommand(e.RichTextBoxElement).Execute(null))));
            tab.Items.Add(CreateGroup("Links",
                this.CreateEditorButton("Hyperlink", e => e.ShowInsertHyperlinkDialog()),
                this.CreateEditorButton("Bookmark", e => e.ShowManageBookmarksDialog()),
                this.CreateEditorButton("Cross-Reference", e => e.ShowInsertCrossReferenceWindow())));
            tab.Items.Add(CreateGroup("Comments", this.CreateEditorButton("Comment", e => e.InsertComment(new Comment()))));
            tab.Items.Add(CreateGroup("Text",
                this.CreateEditorButton("Symbol", e => e.ShowInsertSymbolWindow()),
                this.CreateEditorButton("Date & Time", e => e.ShowInsertDateTimeDialog()),
                this.CreateEditorButton("Page Number", e => e.InsertField(new PageField())),
                this.CreateEditorButton("Code", e => e.ShowCodeFormattingDialog())));
            tab.Items.Add(CreateGroup("Header & Footer",
                this.CreateEditorButton("Header", e => e.FocusHeader()),
                this.CreateEditorButton("Footer", e => e.FocusFooter())));
            return tab;
        }

        /// <summary>
        /// Items are added in the order given, which is their order in the group.
        /// </summary>
        private static RadRibbonBarGroup CreateGroup(string text, params RadItem[] items)
        {
            RadRibbonBarGroup group = new RadRibbonBarGroup { Text = text };
            group.Items.AddRange(items);
            return group;
        }

        private static RadRibbonBarButtonGroup CreateRow(params RadItem[] items)
        {
            RadRibbonBarButtonGroup row = new RadRibbonBarButtonGroup();
            row.Items.AddRange(items);
            return row;
        }

        /// <summary>
        /// Sets a fixed minimum width and a height of 22, and disables stretching so the list keeps
        /// that width inside its row.
        /// </summary>
        private static RadDropDownListElement CreateList(int width)
        {
            RadDropDownListElement list = new RadDropDownListElement();
            list.MinSize = new System.Drawing.Size(width, 22);
            list.StretchHorizontally = false;
            list.StretchVertically = false;
            return list;
        }

        private void AddDialogButton(RadRibbonBarGroup group, Action<RadRichTextEditor> show)
        {
            group.ShowDialogButton = true;
            group.DialogButtonClick += (s, e) => this.Run(show);
        }

        /// <summary>
        /// The command set is read from the editor at click time, not when the button is made. The
        /// ribbon is built before any editor exists, so it could not be read earlier.
        /// </summary>
        private RadButtonElement CreateButton(string text, Action<RichTextBoxCommands> execute)
        {
            return this.CreateEditorButton(text, e => execute(e.Commands));
        }

        private RadButtonElement CreateEditorButton(string text, Action<RadRichTextEditor> execute)
        {
            RadButtonElement button = new RadButtonElement { Text = text };
            button.Click += (s, e) => this.Run(execute);
            return button;
        }

        /// <summary>A button that runs a toggle command and then shows the command's state.</summary>
        private RadToggleButtonElement CreateToggle(string text, Func<RichTextBoxCommands, ToggleCommandBase> command)
        {
            RadToggleButtonElement button = new RadToggleButtonElement { Text = text };
            // After the command runs, IsChecked is set from GetToggleState. The button then shows
            // the command's resulting state, not just the state the click flipped it to.
            button.Click += (s, e) => this.Run(editor =>
            {
                ToggleCommandBase toggle = command(editor.Commands);
                toggle.Execute(null);
                button.IsChecked = toggle.GetToggleState();
            });
            // Tag holds the selector rather than a command, because the command belongs to
            // whichever editor is bound. BindCommands and ToggleCommand_ToggleStateChanged apply
            // the selector to the bound set.
            button.Tag = command;
            return button;
        }

        private RadToggleButtonElement CreateAlignmentButton(string text, RadTextAlignment alignment)
        {
            RadToggleButtonElement button = new RadToggleButtonElement { Text = text, Tag = alignment };
            button.Click += (s, e) => this.Run(editor =>
            {
                editor.Commands.ChangeTextAlignmentCommand.Execute(alignment);
                // Rechecks every alignment button, so the clicked one ends up checked and the
                // other three unchecked, like a radio group.
                this.ShowAlignment(alignment);
            });
            return button;
        }

        /// <summary>
        /// With no editor associated, every button and dialog launcher click is silently ignored.
        /// </summary>
        private void Run(Action<RadRichTextEditor> action)
        {
            if (this.associatedRichTextEditor != null)
            {
                action(this.associatedRichTextEditor);
            }
        }

        private void RunFromList(RadDropDownListElement list, Func<RichTextBoxCommands, RichTextBoxCommandBase> command)
        {
            // Skips selections made by Select or LoadStyles (updating), a cleared selection
            // (SelectedValue null at index -1), and the case of no editor.
            if (!this.updating && list.SelectedValue != null && this.associatedRichTextEditor != null)
            {
                command(this.associatedRichTextEditor.Commands).Execute(list.SelectedValue);
            }
        }

        /// <summary>Follows the state the editor's commands report as the caret moves or the formatting changes.</summary>
        private void BindCommands(RichTextBoxCommands commands)
        {
            // Unsubscribes each toggle's handler from the old set, finding the command through the
            // same Tag selector used when subscribing.
            if (this.boundCommands != null)
            {
                foreach (RadToggleButtonElement button in this.ToggleButtons)
                {
                    ((Func<RichTextBoxCommands, ToggleCommandBase>)button.Tag)(this.boundCommands).ToggleStateChanged -= this.ToggleCommand_ToggleStateChanged;
                }

                this.boundCommands.ChangeTextAlignmentCommand.TextAlignmentChanged -= this.AlignmentChanged;
                this.boundCommands.ChangeFontFamilyCommand.FontFamilyChanged -= this.FontFamilyChanged;
                this.boundCommands.ChangeFontSizeCommand.FontSizeChanged -= this.FontSizeChanged;
                this.boundCommands.ChangeStyleNameCommand.StyleNameChanged -= this.StyleNameChanged;
            }

            this.boundCommands = commands;
            if (commands != null)
            {
                foreach (RadToggleButtonElement button in this.ToggleButtons)
                {
                    ((Func<RichTextBoxCommands, ToggleCommandBase>)button.Tag)(commands).ToggleStateChanged += this.ToggleCommand_ToggleStateChanged;
                }

                commands.ChangeTextAlignmentCommand.TextAlignmentChanged += this.AlignmentChanged;
                commands.ChangeFontFamilyCommand.FontFamilyChanged += this.FontFamilyChanged;
                commands.ChangeFontSizeCommand.FontSizeChanged += this.FontSizeChanged;
                commands.ChangeStyleNameCommand.StyleNameChanged += this.StyleNameChanged;
            }
        }

        /// <summary>
        /// Builds a new array of the five toggles on each call. The alignment buttons are excluded
        /// because their state arrives through TextAlignmentChanged instead.
        /// </summary>
        private RadToggleButtonElement[] ToggleButtons
        {
            get { return new[] { this.boldButton, this.italicButton, this.underlineButton, this.bulletsButton, this.numberingButton }; }
        }

        private void ToggleCommand_ToggleStateChanged(object sender, StylePropertyChangedEventArgs<bool> e)
        {
            // Matches by reference: it applies each button's selector to the bound set and takes
            // the button whose command is the sender.
            RadToggleButtonElement button = this.ToggleButtons.First(b => ((Func<RichTextBoxCommands, ToggleCommandBase>)b.Tag)(this.boundCommands) == sender);
            button.IsChecked = e.NewValue;
        }

        private void AlignmentChanged(object sender, StylePropertyChangedEventArgs<RadTextAlignment?> e)
        {
            this.ShowAlignment(e.NewValue);
        }

        private void ShowAlignment(RadTextAlignment? alignment)
        {
            foreach (RadToggleButtonElement button in this.alignmentButtons)
            {
                // A null alignment leaves all four alignment buttons unchecked.
                button.IsChecked = alignment.HasValue && (RadTextAlignment)button.Tag == alignment.Value;
            }
        }

        private void FontFamilyChanged(object sender, StylePropertyChangedEventArgs<Telerik.WinControls.RichTextEditor.UI.FontFamily> e)
        {
            // A family the FontManager does not know gives null. Since item values are display
            // names, no item matches and the list shows no selection.
            FontFamilyInfo info = FontManager.GetRegisteredFontFamilyInfo(e.NewValue);
            this.Select(this.fontFamilyList, info == null ? null : info.DisplayName);
        }

        private void FontSizeChanged(object sender, StylePropertyChangedEventArgs<double> e)
        {
            // The reverse of the size handler: DIPs are converted to points and rounded to a whole
            // double. A size not in FontSizes, such as 13, matches no item and clears the
            // selection.
            this.Select(this.fontSizeList, Math.Round(Unit.DipToPoint(e.NewValue)));
        }

        private void StyleNameChanged(object sender, StylePropertyChangedEventArgs<string> e)
        {
            this.Select(this.styleList, e.NewValue);
        }

        /// <summary>Shows the list item with this value (none if no item has it) without running its command.</summary>
        private void Select(RadDropDownListElement list, object value)
        {
            // Setting SelectedIndex raises SelectedIndexChanged, and the flag stops that handler
            // from running a command. The finally block lowers the flag even if selection throws.
            this.updating = true;
            try
            {
                // Takes the first item whose value equals the given one, or sets -1 when none
                // does.
                RadListDataItem item = list.Items.FirstOrDefault(i => object.Equals(i.Value, value));
                list.SelectedIndex = item == null ? -1 : list.Items.IndexOf(item);
            }
            finally
            {
                this.updating = false;
            }
        }

        private void Editor_DocumentChanged(object sender, EventArgs e)
        {
            this.LoadStyles();
        }

        /// <summary>The style list offers the primary paragraph and character styles of the document and the built-in ones.</summary>
        private void LoadStyles()
        {
            this.updating = true;
            try
            {
                // The selection is cleared before the items, and both happen while updating is
                // set, so no style command runs.
                this.styleList.SelectedIndex = -1;
                this.styleList.Items.Clear();
                // Without an editor or a document the list stays empty. The return still passes
                // through finally, which resets updating.
                RadDocument document = this.associatedRichTextEditor == null ? null : this.associatedRichTextEditor.Document;
                if (document == null)
                {
                    return;
                }

                // Built-in styles join the document's repository when they are first applied.
                foreach (StyleDefinition style in document.StyleRepository.Concat(BuiltInStyles.GetAllPrimaryStyles()))
                {
                    // Only primary paragraph and character styles are listed. Duplicates are
                    // dropped by Name, and the document's repository is enumerated first, so its
                    // entry is kept over a built-in style of the same name.
                    if (style.IsPrimary && (style.Type == StyleType.Paragraph || style.Type == StyleType.Character)
                        && !this.styleList.Items.Any(i => (string)i.Value == style.Name))
                    {
                        // The item shows DisplayName, but its value is Name, which is what
                        // ChangeStyleNameCommand and StyleNameChanged work with.
                        this.styleList.Items.Add(new RadListDataItem(style.DisplayName, style.Name));
                    }
                }
            }
            finally
            {
                this.updating = false;
            }
        }
    }
}
