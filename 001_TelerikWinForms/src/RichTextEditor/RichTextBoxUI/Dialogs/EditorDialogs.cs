/*
 * Default WinForms implementations of the editor's dialog interfaces, each built on
 * EditorDialogBase by adding labelled rows in its constructor. A Show or ShowDialog call loads the
 * current values into the controls and keeps the context, callbacks or owner in fields. It then
 * opens the form over the editor and, for a modal dialog, clears those fields when it returns. OK
 * runs the overridden Apply, which reads the controls and builds new style, field, hyperlink or
 * inline objects. It hands them back through the context, the callbacks or the owner editor, and
 * returning false keeps the dialog open. Font sizes, indents and spacings are shown in points and
 * stored in DIP.
 */
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Globalization;
using System.Linq;
using System.Windows.Forms;
using Telerik.WinForms.Documents;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.TextSearch;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.Documents.UI.TextDecorations.DecorationProviders;
using UI = Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    /// <summary>Rows and columns of a new table (1 to 63 each), inserted at the caret.</summary>
    public class InsertTableDialog : EditorDialogBase, IInsertTableDialog
    {
        /// <summary>
        /// Rows and columns both range from 1 to 63; ShowDialog does not reset them, so a reused
        /// instance opens with the previous choice.
        /// </summary>
        private readonly NumericUpDown rows;
        private readonly NumericUpDown columns;
        /// <summary>
        /// Set only while ShowDialog's modal loop runs; Apply, reached only from OK inside that
        /// loop, reads its callback.
        /// </summary>
        private InsertTableDialogContext context;

        public InsertTableDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_InsertTableDialog_InsertTable");
            // Columns take the first row and default to 5, rows the second and default to 2.
            this.columns = this.AddRow(LocalizationManager.GetString("Documents_InsertTableDialog_NumberOfColumns"), Number(1, 63, 5));
            this.rows = this.AddRow(LocalizationManager.GetString("Documents_InsertTableDialog_NumberOfRows"), Number(1, 63, 2));
        }

        public void ShowDialog(InsertTableDialogContext context)
        {
            this.context = context;
            this.ShowDialogOver(context.Owner);
            this.context = null;
        }

        protected override bool Apply()
        {
            // The callback takes rows first, then columns, the reverse of the order on screen.
            this.context.InsertTableCallback((int)this.rows.Value, (int)this.columns.Value);
            return true;
        }
    }

    /// <summary>
    /// The character properties of the selection: font, size (points), bold, italic, underline,
    /// strikethrough, sub/superscript and colour. Only what the user changed is applied.
    /// </summary>
    public class FontPropertiesDialog : EditorDialogBase, IFontPropertiesDialog
    {
        private readonly ComboBox fontFamily;
        private readonly NumericUpDown fontSize;
        private readonly CheckBox bold;
        private readonly CheckBox italic;
        private readonly CheckBox underline;
        private readonly CheckBox strikethrough;
        private readonly ComboBox baseline;
        private readonly Button color;
        private FontPropertiesDialogContext context;
        /// <summary>
        /// Null until the user picks a colour in the current opening; ShowDialog resets it so an
        /// earlier pick is not applied again, and Apply sets ForeColor only when it has a value.
        /// </summary>
        private Color? chosenColor;

        public FontPropertiesDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_FontPropertiesDialog_Font");
            this.fontFamily = this.AddRow(LocalizationManager.GetString("Documents_FontPropertiesDialog_FontFamily"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDown });
            // Lists the names of the installed fonts from System.Drawing.FontFamily.Families; the
            // box stays editable, so a name not in the list can be typed.
            this.fontFamily.Items.AddRange(FontFamily.Families.Select(f => (object)f.Name).ToArray());
            // Sizes run from 1 to 1638 points with one decimal; the box starts at 11 until
            // ShowDialog loads the current size.
            this.fontSize = this.AddRow(LocalizationManager.GetString("Documents_FontPropertiesDialog_Size"), Number(1, 1638, 11, 1));
            // ThreeState lets the user cycle each box to Indeterminate, which Apply treats as
            // leaving that property unset; ShowDialog itself sets only Checked or Unchecked.
            this.bold = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_FontPropertiesDialog_Bold"), ThreeState = true });
            this.italic = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_FontPropertiesDialog_Italic"), ThreeState = true });
            this.underline = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_FontPropertiesDialog_Underline"), ThreeState = true });
            this.strikethrough = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_FontPropertiesDialog_Strikethrough"), ThreeState = true });
            this.baseline = this.AddRow(LocalizationManager.GetString("Documents_FontPropertiesDialog_Effects"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            // The items are the BaselineAlignment values themselves, so Apply can cast
            // SelectedItem back.
            this.baseline.Items.AddRange(new object[] { BaselineAlignment.Baseline, BaselineAlignment.Subscript, BaselineAlignment.Superscript });
            this.color = this.AddRow(LocalizationManager.GetString("Documents_FontPropertiesDialog_FontColor"), new Button { Text = "..." });
            // The button's BackColor serves as the colour swatch; the picker opens on the swatch
            // colour, and only a choice confirmed with OK is kept.
            this.color.Click += (s, e) =>
            {
                using (ColorDialog dialog = new ColorDialog { Color = this.color.BackColor })
                {
                    if (dialog.ShowDialog(this) == DialogResult.OK)
                    {
                        this.chosenColor = dialog.Color;
                        this.color.BackColor = dialog.Color;
                    }
                }
            };
        }

        public void ShowDialog(FontPropertiesDialogContext context)
        {
            this.context = context;
            this.chosenColor = null;
            // Reads the editor's current editing style when there is an owner, otherwise the
            // context's default style.
            SpanProperties current = context.Owner != null ? context.Owner.CurrentEditingStyle.SpanProperties : context.DefaultStyle.SpanProperties;
            // An empty box here means Apply leaves the font family unset.
            this.fontFamily.Text = current.FontFamily != null ? current.FontFamily.Source : string.Empty;
            // Converts DIP to points, rounds to one decimal and clamps to 1..1638, because
            // NumericUpDown throws on a value outside its range; 16 DIP shows as 12.
            this.fontSize.Value = (decimal)Math.Max(1, Math.Min(1638, Math.Round(Unit.DipToPoint(current.FontSize), 1)));
            this.bold.CheckState = current.FontWeight == UI.FontWeights.Bold ? CheckState.Checked : CheckState.Unchecked;
            this.italic.CheckState = current.FontStyle == UI.FontStyles.Italic ? CheckState.Checked : CheckState.Unchecked;
            // Underline counts as on for any decoration other than none.
            this.underline.CheckState = current.UnderlineDecoration != null && !(current.UnderlineDecoration is NoneLineDecoration) ? CheckState.Checked : CheckState.Unchecked;
            this.strikethrough.CheckState = current.Strikethrough ? CheckState.Checked : CheckState.Unchecked;
            this.baseline.SelectedItem = current.BaselineAlignment;
            this.color.BackColor = current.ForeColor;
            this.ShowDialogOver(context.Owner);
            this.context = null;
        }

        protected override bool Apply()
        {
            // Starts from a new character style and sets on it only what the controls call for
            // before handing it to the callback.
            StyleDefinition style = new StyleDefinition(StyleType.Character);
            SpanProperties span = style.SpanProperties;
            if (!string.IsNullOrWhiteSpace(this.fontFamily.Text))
            {
                span.FontFamily = new UI.FontFamily(this.fontFamily.Text.Trim());
            }

            // Size is always set, converted back from points to DIP: 12 pt becomes 16.
            span.FontSize = Unit.PointToDip((double)this.fontSize.Value);
            if (this.bold.CheckState != CheckState.Indeterminate)
            {
                span.FontWeight = this.bold.Checked ? UI.FontWeights.Bold : UI.FontWeights.Normal;
            }

            if (this.italic.CheckState != CheckState.Indeterminate)
            {
                span.FontStyle = this.italic.Checked ? UI.FontStyles.Italic : UI.FontStyles.Normal;
            }

            if (this.underline.CheckState != CheckState.Indeterminate)
            {
                // The cast gives both branches the provider interface type: checked means a single
                // line, unchecked means no underline.
                span.UnderlineDecoration = this.underline.Checked ? (IUnderlineUIDecorationProvider)UnderlineTypes.Line : UnderlineTypes.None;
            }

            if (this.strikethrough.CheckState != CheckState.Indeterminate)
            {
                span.Strikethrough = this.strikethrough.Checked;
            }

            if (this.baseline.SelectedItem != null)
            {
                span.BaselineAlignment = (BaselineAlignment)this.baseline.SelectedItem;
            }

            if (this.chosenColor.HasValue)
            {
                span.ForeColor = this.chosenColor.Value;
            }

            this.context.ApplyCallback(style);
            return true;
        }
    }

    /// <summary>
    /// Alignment, indents, spacing (points) and line spacing of the selected paragraphs; "Tabs..."
    /// opens the tab stops dialog.
    /// </summary>
    public class ParagraphPropertiesDialog : EditorDialogBase, IParagraphPropertiesDialog
    {
        private readonly ComboBox alignment;
        private readonly NumericUpDown leftIndent;
        private readonly NumericUpDown rightIndent;
        private readonly NumericUpDown firstLineIndent;
        private readonly NumericUpDown spacingBefore;
        private readonly NumericUpDown spacingAfter;
        private readonly ComboBox lineSpacingType;
        private readonly NumericUpDown lineSpacing;
        private ParagraphPropertiesDialogContext context;

        public ParagraphPropertiesDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_Paragraph");
            this.alignment = this.AddRow(LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_Alignment"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            // Lists every RadTextAlignment value as a boxed enum, which is why ShowDialog can
            // select by value.
            this.alignment.Items.AddRange(Enum.GetValues(typeof(RadTextAlignment)).Cast<object>().ToArray());
            // Indents run from -1000 to 1000 points with one decimal; spacing before and after run
            // from 0 to 1584.
            this.leftIndent = this.AddRow(LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_LeftIndent"), Number(-1000, 1000, 0, 1));
            this.rightIndent = this.AddRow(LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_RightIndent"), Number(-1000, 1000, 0, 1));
            this.firstLineIndent = this.AddRow(LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_FirstLineIndent"), Number(-1000, 1000, 0, 1));
            this.spacingBefore = this.AddRow(LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_SpacingBefore"), Number(0, 1584, 0, 1));
            this.spacingAfter = this.AddRow(LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_SpacingAfter"), Number(0, 1584, 0, 1));
            this.lineSpacingType = this.AddRow(LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_LineSpacing"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            this.lineSpacingType.Items.AddRange(Enum.GetValues(typeof(LineSpacingType)).Cast<object>().ToArray());
            // Holds a factor with two decimals when the type is Auto and points otherwise, as
            // ShowDialog and Apply convert it.
            this.lineSpacing = this.AddRow(LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_At"), Number(0, 1584, 1, 2));
            Button tabs = new Button { Text = LocalizationManager.GetString("Documents_ParagraphPropertiesDialog_Tabs") };
            tabs.Click += (s, e) =>
            {
                // Opens the tab stops dialog through the context; nothing happens when the context
                // gives no callback.
                if (this.context != null && this.context.ShowTabStopsPropertiesDialogCallback != null)
                {
                    this.context.ShowTabStopsPropertiesDialogCallback();
                }
            };
            // Added after Cancel and OK to a right-to-left flow, so Tabs sits to the left of OK.
            this.ButtonPanel.Controls.Add(tabs);
        }

        public void ShowDialog(ParagraphPropertiesDialogContext context)
        {
            this.context = context;
            ParagraphProperties p = context.StyleInfo.ParagraphProperties;
            this.alignment.SelectedItem = p.TextAlignment;
            this.leftIndent.Value = ToPoints(p.LeftIndent, this.leftIndent);
            this.rightIndent.Value = ToPoints(p.RightIndent, this.rightIndent);
            this.firstLineIndent.Value = ToPoints(p.FirstLineIndent, this.firstLineIndent);
            this.spacingBefore.Value = ToPoints(p.SpacingBefore, this.spacingBefore);
            this.spacingAfter.Value = ToPoints(p.SpacingAfter, this.spacingAfter);
            this.lineSpacingType.SelectedItem = p.LineSpacingType;
            // Auto line spacing is a plain factor and shows unconverted, so 1.15 stays 1.15; other
            // types are DIP shown as points, so 24 DIP shows as 18. The result is clamped to the
            // box's 0..1584 range.
            this.lineSpacing.Value = (decimal)Math.Max(0, Math.Min(1584, p.LineSpacingType == LineSpacingType.Auto ? p.LineSpacing : Unit.DipToPoint(p.LineSpacing)));
            this.ShowDialogOver(context.Owner);
            this.context = null;
        }

        /// <summary>
        /// Converts DIP for display: to points, rounded to one decimal, then clamped to that box's
        /// own Minimum and Maximum so setting Value cannot throw; 2000 DIP is 1500 pt and shows as
        /// 1000 in an indent box.
        /// </summary>
        private static decimal ToPoints(double dip, NumericUpDown box)
        {
            return Math.Max(box.Minimum, Math.Min(box.Maximum, (decimal)Math.Round(Unit.DipToPoint(dip), 1)));
        }

        protected override bool Apply()
        {
            // Every indent and spacing is written whether or not it changed; alignment is written
            // only when one is selected.
            StyleDefinition style = new StyleDefinition(StyleType.Paragraph);
            ParagraphProperties p = style.ParagraphProperties;
            if (this.alignment.SelectedItem != null)
            {
                p.TextAlignment = (RadTextAlignment)this.alignment.SelectedItem;
            }

            p.LeftIndent = Unit.PointToDip((double)this.leftIndent.Value);
            p.RightIndent = Unit.PointToDip((double)this.rightIndent.Value);
            p.FirstLineIndent = Unit.PointToDip((double)this.firstLineIndent.Value);
            p.SpacingBefore = Unit.PointToDip((double)this.spacingBefore.Value);
            p.SpacingAfter = Unit.PointToDip((double)this.spacingAfter.Value);
            // With no type selected, Auto is assumed and the value is taken as a factor.
            LineSpacingType type = this.lineSpacingType.SelectedItem != null ? (LineSpacingType)this.lineSpacingType.SelectedItem : LineSpacingType.Auto;
            p.LineSpacingType = type;
            // The inverse of the ShowDialog conversion: Auto keeps the number, other types turn
            // points into DIP, so 18 pt becomes 24.
            p.LineSpacing = type == LineSpacingType.Auto ? (double)this.lineSpacing.Value : Unit.PointToDip((double)this.lineSpacing.Value);
            this.context.ApplyPropCallback(style);
            return true;
        }
    }

    /// <summary>
    /// A hyperlink to a web address or to a bookmark of the document, with the text it shows,
    /// a tooltip and where it opens.
    /// </summary>
    public class InsertHyperlinkDialog : EditorDialogBase, IInsertHyperlinkDialog
    {
        private readonly TextBox text;
        private readonly RadioButton toAddress;
        private readonly RadioButton toBookmark;
        private readonly TextBox address;
        private readonly ComboBox bookmark;
        private readonly ComboBox target;
        private Action<string, HyperlinkInfo> insertCallback;
        /// <summary>
        /// Both callbacks are held only while ShowDialog runs, which clears them after the modal
        /// loop.
        /// </summary>
        private Action cancelCallback;

        public InsertHyperlinkDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_InsertHyperlinkDialog_Hyperlink");
            this.text = this.AddRow(LocalizationManager.GetString("Documents_InsertHyperlinkDialog_TextToDisplay"), new TextBox());
            this.toAddress = this.AddRow(null, new RadioButton { Text = LocalizationManager.GetString("Documents_InsertHyperlinkDialog_WebAddress"), Checked = true, AutoSize = true });
            this.address = this.AddRow(LocalizationManager.GetString("Documents_InsertHyperlinkDialog_Address"), new TextBox());
            this.toBookmark = this.AddRow(null, new RadioButton { Text = LocalizationManager.GetString("Documents_InsertHyperlinkDialog_Bookmark"), AutoSize = true });
            this.bookmark = this.AddRow(LocalizationManager.GetString("Documents_InsertHyperlinkDialog_SelectBookmark"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            this.target = this.AddRow(LocalizationManager.GetString("Documents_InsertHyperlinkDialog_Target"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            this.target.Items.AddRange(Enum.GetValues(typeof(HyperlinkTargets)).Cast<object>().ToArray());
            // One handler is enough: both radio buttons share the rows panel, so checking one
            // unchecks the other and toAddress raises CheckedChanged either way.
            this.toAddress.CheckedChanged += (s, e) => this.UpdateEnabled();
        }

        /// <summary>
        /// Enables the address box for a web link and the bookmark list for an anchor, never both.
        /// </summary>
        private void UpdateEnabled()
        {
            this.address.Enabled = this.toAddress.Checked;
            this.bookmark.Enabled = !this.toAddress.Checked;
        }

        public void ShowDialog(string text, HyperlinkInfo currentHyperlinkInfo, IEnumerable<string> bookmarkNames,
            Action<string, HyperlinkInfo> insertHyperlinkCallback, Action cancelCallback, RadRichTextBox owner)
        {
            this.insertCallback = insertHyperlinkCallback;
            this.cancelCallback = cancelCallback;
            this.text.Text = text ?? string.Empty;
            this.bookmark.Items.Clear();
            // The list is rebuilt on every opening from the names given; bookmarkNames must not be
            // null, since Cast would throw.
            this.bookmark.Items.AddRange(bookmarkNames.Cast<object>().ToArray());
            // A link that is an anchor opens on the Bookmark option with its name selected; any
            // other link, or none, opens on Web address.
            bool isAnchor = currentHyperlinkInfo != null && currentHyperlinkInfo.IsAnchor;
            this.toAddress.Checked = !isAnchor;
            this.toBookmark.Checked = isAnchor;
            this.address.Text = currentHyperlinkInfo != null && !isAnchor ? currentHyperlinkInfo.NavigateUri : string.Empty;
            // isAnchor is true only with a non-null link, so this branch never reads a null.
            this.bookmark.SelectedItem = isAnchor ? currentHyperlinkInfo.NavigateUri : null;
            // An existing link keeps its target; a new one defaults to Blank.
            this.target.SelectedItem = currentHyperlinkInfo != null ? currentHyperlinkInfo.Target : HyperlinkTargets.Blank;
            this.UpdateEnabled();
            // Any close other than OK, such as Cancel, Esc or the title-bar button, reports a
            // cancel to the caller.
            if (this.ShowDialogOver(owner) != DialogResult.OK && this.cancelCallback != null)
            {
                this.cancelCallback();
            }

            this.insertCallback = null;
            this.cancelCallback = null;
        }

        protected override bool Apply()
        {
            // The URI is the trimmed address or the selected bookmark name; an empty or missing
            // one returns false, which keeps the dialog open.
            string uri = this.toAddress.Checked ? this.address.Text.Trim() : this.bookmark.SelectedItem as string;
            if (string.IsNullOrEmpty(uri))
            {
                return false;
            }

            // IsAnchor follows the chosen option; with no target selected, Blank is used.
            HyperlinkInfo info = new HyperlinkInfo
            {
                NavigateUri = uri,
                IsAnchor = !this.toAddress.Checked,
                Target = this.target.SelectedItem != null ? (HyperlinkTargets)this.target.SelectedItem : HyperlinkTargets.Blank,
            };
            // Empty display text is passed as null, leaving the caller to decide what the link
            // shows.
            this.insertCallback(string.IsNullOrEmpty(this.text.Text) ? null : this.text.Text, info);
            return true;
        }
    }

    /// <summary>
    /// Date and time formats of the current moment; the chosen one is inserted as text or, with
    /// "Update automatically", as a DATE field.
    /// </summary>
    public class InsertDateTimeDialog : EditorDialogBase, IInsertDateTimeDialog
    {
        /// <summary>
        /// Each entry is a .NET date and time format: one-letter entries are standard formats, the
        /// rest are custom patterns.
        /// </summary>
        private static readonly string[] Formats =
        {
            "d", "D", "dd.MM.yyyy", "yyyy-MM-dd", "d MMMM yyyy", "MMMM d, yyyy", "dddd, d MMMM yyyy", "MM/dd/yy",
            "t", "T", "HH:mm", "HH:mm:ss", "g", "G",
        };

        private readonly ListBox formats;
        private readonly CheckBox updateAutomatically;
        private Func<Field, bool> insertField;
        private Action<Inline> insertInline;

        public InsertDateTimeDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_InsertDateTimeDialog_DateAndTime");
            // A list without a label, spanning both columns; its items are key/value pairs
            // displayed by their Value.
            this.formats = this.AddRow(null, new ListBox { Height = 220, Width = 280 });
            this.updateAutomatically = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_InsertDateTimeDialog_UpdateAutomatically"), AutoSize = true });
            // Double-clicking an entry acts like OK.
            this.formats.DoubleClick += (s, e) => this.OkButton.PerformClick();
        }

        public void ShowDialog(Func<Field, bool> insertFieldCallback, Action<Inline> insertInlineCallback, RadRichTextBox owner)
        {
            this.insertField = insertFieldCallback;
            this.insertInline = insertInlineCallback;
            // Now is read once, so every preview, and any plain-text insert, shows the moment the
            // dialog opened.
            DateTime now = DateTime.Now;
            this.formats.Items.Clear();
            foreach (string format in Formats)
            {
                // Key is the pattern for a DATE field and Value the moment formatted in the
                // current culture; with en-US, "g" gives the key "M/d/yyyy h:mm tt".
                this.formats.Items.Add(new KeyValuePair<string, string>(ToWordFormat(format), now.ToString(format, CultureInfo.CurrentCulture)));
            }

            this.formats.DisplayMember = "Value";
            // Preselects the first entry, so OK works without a click.
            this.formats.SelectedIndex = 0;
            this.ShowDialogOver(owner);
            this.insertField = null;
            this.insertInline = null;
        }

        /// <summary>The culture's pattern for a standard .NET format letter (Word fields take custom patterns only).</summary>
        private static string ToWordFormat(string format)
        {
            if (format.Length != 1)
            {
                // Multi-letter formats are already custom patterns and pass through unchanged, so
                // "HH:mm" stays "HH:mm".
                return format;
            }

            DateTimeFormatInfo info = CultureInfo.CurrentCulture.DateTimeFormat;
            switch (format)
            {
                case "d": return info.ShortDatePattern;
                case "D": return info.LongDatePattern;
                case "t": return info.ShortTimePattern;
                case "T": return info.LongTimePattern;
                case "g": return info.ShortDatePattern + " " + info.ShortTimePattern;
                // Of the listed formats, only "G" reaches this case: short date plus long time.
                default: return info.ShortDatePattern + " " + info.LongTimePattern;
            }
        }

        protected override bool Apply()
        {
            // Guards against an empty selection; false keeps the dialog open.
            if (this.formats.SelectedItem == null)
            {
                return false;
            }

            KeyValuePair<string, string> item = (KeyValuePair<string, string>)this.formats.SelectedItem;
            // Checked inserts a DateField carrying the pattern in Key; otherwise a plain Span with
            // the preview text is inserted.
            if (this.updateAutomatically.Checked)
            {
                this.insertField(new DateField { DateTimeFormatting = item.Key });
            }
            else
            {
                this.insertInline(new Span(item.Value));
            }

            return true;
        }
    }

    /// <summary>
    /// Size, rotation and (for floating images) text wrapping of the selected image; OK replaces
    /// the image with a changed copy.
    /// </summary>
    public class FloatingBlockPropertiesDialog : EditorDialogBase, IFloatingBlockPropertiesDialog
    {
        private readonly NumericUpDown width;
        private readonly NumericUpDown height;
        private readonly NumericUpDown rotation;
        private readonly ComboBox wrapping;
        private readonly CheckBox allowOverlap;
        /// <summary>
        /// The edited block stays unchanged, so the callback receives both it and its edited copy.
        /// </summary>
        private Inline block;
        private Action<Inline, Inline> replaceCallback;

        public FloatingBlockPropertiesDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_Layout");
            this.width = this.AddRow(LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_Width"), Number(1, 10000, 100));
            this.height = this.AddRow(LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_Height"), Number(1, 10000, 100));
            // Width and height run from 1 to 10000, rotation from -360 to 360 degrees, all whole
            // numbers.
            this.rotation = this.AddRow(LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_Rotation"), Number(-360, 360, 0));
            this.wrapping = this.AddRow(LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_WrappingStyle"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            this.wrapping.Items.AddRange(new object[] { WrappingStyle.TextWrap, WrappingStyle.TopAndBottom, WrappingStyle.InFrontOfText, WrappingStyle.BehindText, WrappingStyle.ThroughText });
            this.allowOverlap = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_FloatingBlockPropertiesDialog_AllowOverlap"), AutoSize = true });
        }

        /// <summary>
        /// Finds the picture in either form: a floating block's inner ImageInline, an ImageInline
        /// itself, or null for anything else.
        /// </summary>
        private static ImageInline GetImage(Inline inline)
        {
            FloatingImageBlock floating = inline as FloatingImageBlock;
            return floating != null ? floating.ImageInline : inline as ImageInline;
        }

        public void ShowDialog(Inline selectedBlock, Action<Inline, Inline> replaceCallback, RadRichTextBox owner)
        {
            // Anything that is not an image returns at once, without opening the dialog or calling
            // back.
            ImageInline image = GetImage(selectedBlock);
            if (image == null)
            {
                return;
            }

            this.block = selectedBlock;
            this.replaceCallback = replaceCallback;
            FloatingImageBlock floating = selectedBlock as FloatingImageBlock;
            // Rounded and clamped to the boxes' ranges so setting Value cannot throw; an image
            // 12000 wide shows as 10000.
            this.width.Value = (decimal)Math.Max(1, Math.Min(10000, Math.Round(image.Width)));
            this.height.Value = (decimal)Math.Max(1, Math.Min(10000, Math.Round(image.Height)));
            this.rotation.Value = (decimal)Math.Max(-360, Math.Min(360, Math.Round(image.RotateAngle)));
            // Wrapping and overlap belong to floating blocks only; for inline images they are
            // disabled, and wrapping is left unselected.
            this.wrapping.Enabled = this.allowOverlap.Enabled = floating != null;
            this.wrapping.SelectedItem = floating != null ? (object)floating.WrappingStyle : null;
            this.allowOverlap.Checked = floating != null && floating.AllowOverlap;
            this.ShowDialogOver(owner);
            this.block = null;
            this.replaceCallback = null;
        }

        protected override bool Apply()
        {
            // Works on a deep copy, so the document changes only through the callback, which gets
            // the original and then the copy.
            Inline copy = (Inline)this.block.CreateDeepCopy();
            ImageInline image = GetImage(copy);
            image.Size = new Size((int)this.width.Value, (int)this.height.Value);
            image.RotateAngle = (double)this.rotation.Value;
            FloatingImageBlock floating = copy as FloatingImageBlock;
            if (floating != null)
            {
                // Wrapping is written only when one is selected; overlap is always written.
                if (this.wrapping.SelectedItem != null)
                {
                    floating.WrappingStyle = (WrappingStyle)this.wrapping.SelectedItem;
                }

                floating.AllowOverlap = this.allowOverlap.Checked;
            }

            this.replaceCallback(this.block, copy);
            return true;
        }
    }

    /// <summary>Which users may edit the selection: checked users get a permission range around it.</summary>
    public class ChangeEditingPermissionsDialog : EditorDialogBase, IChangeEditingPermissionsDialog
    {
        private readonly CheckedListBox users;
        private ChangeEditingPermissionsDialogContext context;

        public ChangeEditingPermissionsDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_ChangeEditingPermissionsDialog_EditingPermissions");
            // CheckOnClick toggles an item with a single click.
            this.users = this.AddRow(null, new CheckedListBox { Height = 200, Width = 280, CheckOnClick = true });
        }

        public void ShowDialog(ChangeEditingPermissionsDialogContext context, RadRichTextBox owner)
        {
            this.context = context;
            this.users.Items.Clear();
            foreach (PermissionInfo user in context.Users)
            {
                // A user starts checked when an existing permission matches both its Name and its
                // Type.
                bool granted = context.Permissions.Any(p => p.Name == user.Name && p.Type == user.Type);
                this.users.Items.Add(new UserItem(user), granted);
            }

            this.ShowDialogOver(owner);
            this.context = null;
        }

        protected override bool Apply()
        {
            // Builds the difference from the permissions the dialog opened with. For users A
            // (granted) and B (not), unchecking A and checking B gives added = [B] and removed =
            // [A's range]; unchanged users appear in neither list.
            List<PermissionRangeInfo> added = new List<PermissionRangeInfo>();
            List<PermissionRangeInfo> removed = new List<PermissionRangeInfo>();
            for (int i = 0; i < this.users.Items.Count; i++)
            {
                PermissionInfo user = ((UserItem)this.users.Items[i]).User;
                PermissionRangeInfo existing = this.context.Permissions.FirstOrDefault(p => p.Name == user.Name && p.Type == user.Type);
                bool isChecked = this.users.GetItemChecked(i);
                if (isChecked && existing == null)
                {
                    // A new range carries only the user's Name and Type.
                    added.Add(new PermissionRangeInfo { Name = user.Name, Type = user.Type });
                }
                else if (!isChecked && existing != null)
                {
                    // The existing range object itself is passed back, not a copy made here.
                    removed.Add(existing);
                }
            }

            // Called once with both lists, even when both are empty.
            this.context.UpdatePermissionRanges(added, removed);
            return true;
        }

        private class UserItem
        {
            public UserItem(PermissionInfo user)
            {
                this.User = user;
            }

            public PermissionInfo User { get; private set; }

            public override string ToString()
            {
                // Shows DisplayName, or Name when DisplayName is null.
                return this.User.DisplayName ?? this.User.Name;
            }
        }
    }

    /// <summary>
    /// Inserts a table of contents field built from the heading styles: how many heading levels,
    /// with or without page numbers, entries as hyperlinks.
    /// </summary>
    public class InsertTableOfContentsDialog : EditorDialogBase, IInsertTableOfContentsDialog
    {
        private readonly NumericUpDown levels;
        private readonly CheckBox showPageNumbers;
        private readonly CheckBox hyperlinks;
        /// <summary>
        /// Held only during the modal loop, because Apply inserts the field through the editor
        /// itself and needs it non-null.
        /// </summary>
        private RadRichTextBox owner;

        public InsertTableOfContentsDialog()
        {
            this.Text = LocalizationManager.GetString("Documents_InsertTableOfContentsDialog_TableOfContents");
            // One to nine heading levels, three by default.
            this.levels = this.AddRow(LocalizationManager.GetString("Documents_InsertTableOfContentsDialog_ShowLevels"), Number(1, 9, 3));
            this.showPageNumbers = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_InsertTableOfContentsDialog_ShowPageNumbers"), Checked = true, AutoSize = true });
            this.hyperlinks = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_InsertTableOfContentsDialog_UseHyperlinks"), Checked = true, AutoSize = true });
        }

        public void Show(InsertTableOfContentsDialogContext context, RadRichTextBox owner)
        {
            this.owner = owner;
            this.ShowDialogOver(owner);
            this.owner = null;
        }

        protected override bool Apply()
        {
            // Three levels give the range "1-3", with the digits formatted invariantly;
            // DontShowPageNumbers is the inverse of its check box.
            TableOfContentsField field = new TableOfContentsField
            {
                UseOutlineLevelsInRange = true,
                OutlineLevelsInRange = "1-" + ((int)this.levels.Value).ToString(CultureInfo.InvariantCulture),
                DontShowPageNumbers = !this.showPageNumbers.Checked,
                HyperlinkEntries = this.hyperlinks.Checked,
            };
            this.owner.InsertField(field);
            return true;
        }
    }

    /// <summary>
    /// Inserts a reference to a bookmark, heading or caption of the document: its text, page
    /// number or position (above/below), optionally as a hyperlink. Stays open until closed.
    /// </summary>
    public class InsertCrossReferenceWindow : EditorDialogBase, IInsertCrossReferenceWindow
    {
        /// <summary>
        /// Index 0 is Heading, 1 is Bookmark, and each further item is a caption label; FillItems
        /// and Apply both rely on this order.
        /// </summary>
        private readonly ComboBox referenceType;
        private readonly ComboBox content;
        private readonly ListBox items;
        private readonly CheckBox asHyperlink;
        private InsertCrossReferenceWindowContext context;
        /// <summary>
        /// Context and owner stay set after Show returns, because the window does not block and
        /// Apply runs later.
        /// </summary>
        private RadRichTextBox owner;

        public InsertCrossReferenceWindow()
        {
            this.Text = LocalizationManager.GetString("Documents_InsertCrossReferenceWindow_CrossReference");
            this.referenceType = this.AddRow(LocalizationManager.GetString("Documents_InsertCrossReferenceWindow_ReferenceType"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            this.content = this.AddRow(LocalizationManager.GetString("Documents_InsertCrossReferenceWindow_InsertReferenceTo"), new ComboBox { DropDownStyle = ComboBoxStyle.DropDownList });
            // The content choices are the ReferenceContentType values; Show resets the choice to
            // EntireContent on every call.
            this.content.Items.AddRange(Enum.GetValues(typeof(ReferenceContentType)).Cast<object>().ToArray());
            this.asHyperlink = this.AddRow(null, new CheckBox { Text = LocalizationManager.GetString("Documents_InsertCrossReferenceWindow_InsertAsHyperlink"), Checked = true, AutoSize = true });
            this.items = this.AddRow(null, new ListBox { Height = 200, Width = 320 });
            // Changing the reference type refills the list of targets.
            this.referenceType.SelectedIndexChanged += (s, e) => this.FillItems();
            this.OkButton.Text = LocalizationManager.GetString("Documents_InsertCrossReferenceWindow_Insert");
            this.CancelDialogButton.Text = LocalizationManager.GetString("Documents_InsertCrossReferenceWindow_Close");
            // Close only hides the window, like the title-bar close handled in EditorDialogBase,
            // so the same instance can be shown again.
            this.CancelDialogButton.Click += (s, e) => this.Hide();
        }

        public void Show(InsertCrossReferenceWindowContext context, RadRichTextBox owner)
        {
            this.context = context;
            this.owner = owner;
            // The type list is rebuilt on every Show, so caption labels added since the last
            // opening appear.
            this.referenceType.Items.Clear();
            this.referenceType.Items.Add(LocalizationManager.GetString("Documents_InsertCrossReferenceWindow_Heading"));
            this.referenceType.Items.Add(LocalizationManager.GetString("Documents_InsertCrossReferenceWindow_Bookmark"));
            foreach (CaptionDefinition caption in context.Document.CaptionDefinitions.Values)
            {
                this.referenceType.Items.Add(caption.Label);
            }

            // Clearing the items left no selection, so setting index 0 raises SelectedIndexChanged
            // and FillItems lists the headings.
            this.referenceType.SelectedIndex = 0;
            this.content.SelectedItem = ReferenceContentType.EntireContent;
            // A window that is already open is only refreshed, not shown again.
            if (!this.Visible)
            {
                this.ShowOver(owner);
            }
        }

        private void FillItems()
        {
            this.items.Items.Clear();
            // Without a context there is nothing to list, and the list stays empty.
            if (this.context == null)
            {
                return;
            }

            RadDocument document = this.context.Document;
            int index = this.referenceType.SelectedIndex;
            if (index == 0)
            {
                // Headings are the paragraphs whose IsHeading is true, each shown by its span
                // text.
                foreach (Paragraph heading in document.EnumerateChildrenOfType<Paragraph>().Where(p => p.IsHeading))
                {
                    this.items.Items.Add(new ReferenceItem(heading, GetText(heading)));
                }
            }
            else if (index == 1)
            {
                foreach (BookmarkRangeStart bookmark in document.GetAllBookmarks())
                {
                    this.items.Items.Add(new ReferenceItem(bookmark, bookmark.Name));
                }
            }
            else
            {
                // Any other index is a caption label. A paragraph belongs to it when its text
                // starts with the label and a space, compared ordinally, so "Figure" matches
                // "Figure 1 Chart" but not "Figures" or "figure 1".
                string label = (string)this.referenceType.SelectedItem;
                foreach (Paragraph paragraph in document.EnumerateChildrenOfType<Paragraph>())
                {
                    string text = GetText(paragraph);
                    if (text.StartsWith(label + " ", StringComparison.Ordinal))
                    {
                        this.items.Items.Add(new ReferenceItem(paragraph, text));
                    }
                }
            }
        }

        private static string GetText(Paragraph paragraph)
        {
            // Joins only the text of the paragraph's spans; other inline elements add nothing.
            return string.Concat(paragraph.EnumerateChildrenOfType<Span>().Select(s => s.Text));
        }

        protected override bool Apply()
        {
            ReferenceItem item = this.items.SelectedItem as ReferenceItem;
            // Without a selected item or an owner, nothing is inserted and the window stays open.
            if (item == null || this.owner == null)
            {
                return false;
            }

            // With no content choice, EntireContent is used.
            ReferenceContentType contentType = this.content.SelectedItem != null ? (ReferenceContentType)this.content.SelectedItem : ReferenceContentType.EntireContent;
            BookmarkRangeStart bookmark = item.Target as BookmarkRangeStart;
            // Bookmarks are recognised by the target's type; headings and captions are both
            // paragraphs, so the selected reference type tells them apart.
            if (bookmark != null)
            {
                this.owner.InsertCrossReferenceToBookmark(bookmark.Name, contentType, this.asHyperlink.Checked);
            }
            else if (this.referenceType.SelectedIndex == 0)
            {
                this.owner.InsertCrossReferenceToHeading((Paragraph)item.Target, contentType, this.asHyperlink.Checked);
            }
            else
            {
                this.owner.InsertCrossReferenceToCaption((Paragraph)item.Target, contentType, this.asHyperlink.Checked);
            }

            // The window stays open for further references.
            return false;
        }

        /// <summary>
        /// Pairs the referenced object with the text shown for it in the list.
        /// </summary>
        private class ReferenceItem
        {
            public ReferenceItem(object target, string text)
            {
                this.Target = target;
                this.Text = text;
            }

            public object Target { get; private set; }

            public string Text { get; private set; }

            public override string ToString()
            {
                return this.Text;
            }
        }
    }
}
