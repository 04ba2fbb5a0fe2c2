/*
 * Shows a live sample table of contents or table of figures in a read-only rich text editor, and
 * lets the user choose whether page numbers are shown, whether they are right-aligned and which
 * tab leader is used. Each public setting is applied through its property setter, which raises
 * PropertyChanged and leads to UpdateUI. UpdateUI discards the preview document, rebuilds it from
 * the current values and writes those values back into the check boxes and drop-down. The setters'
 * equality checks make the control events caused by those write-backs do nothing. The sample data
 * and defaults are created only in OnLoad, so the full preview is first built when the control
 * loads.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Telerik.WinControls.UI;
using Telerik.WinForms.Documents.FormatProviders.Html;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.UI.Extensibility;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    [ToolboxItem(false)]
    public partial class PrintPreview: UserControl
    {
        #region Fields

        /// <summary>
        /// Sample page-number text for each entry level. InitializeFields fills keys 1 to 9, and
        /// UpdateUI looks up one key per level when page numbers are shown, so Level must stay
        /// within that range in that case.
        /// </summary>
        private Dictionary<int, string> headingLevelToPageNumber;
        /// <summary>
        /// Pairs of display text and leader value bound to the drop-down: Item1 is shown and Item2
        /// becomes its SelectedValue.
        /// </summary>
        private List<Tuple<string, TabStopLeader>> tabStopLeaders;
        private bool showPageNumbers;
        private bool rightAlignPageNumbers;
        private TabStopLeader tabLeader;
        private int level;
        private string selectedCaptionLabel;

        #endregion Fields

        #region Constructors

        /// <summary>
        /// Makes the embedded editor a display only: it cannot be edited or selected and is not
        /// spell-checked. The sample content is inserted later by UpdateUI through
        /// RichTextBoxElement.Insert.
        /// </summary>
        public PrintPreview()
        {
            this.InitializeComponent();

            this.radRichTextEditorPrintPreview.RichTextBoxElement.IsReadOnly = true;
            this.radRichTextEditorPrintPreview.RichTextBoxElement.IsSelectionEnabled = false;

            this.radRichTextEditorPrintPreview.RichTextBoxElement.IsSpellCheckingEnabled = false;

            this.LocalizeStrings();
        }

        #region Private Methods

        private void LocalizeStrings()
        {
            this.radLabel1.Text = LocalizationManager.GetString("Documents_TableofContentsDialog_PrintPreview");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_TableofContentsDialog_TabLeader");
            this.radCheckBoxShowPageNumbers.Text = LocalizationManager.GetString("Documents_TableofContentsDialog_ShowPageNumbers");
            this.radCheckBoxRightAlign.Text = LocalizationManager.GetString("Documents_TableofContentsDialog_RightAlignPageNumbers");
        }
        #endregion Private Methods

        #endregion Constructors

        #region Properties

        [Browsable(false)]
        public bool ShowPageNumbers
        {
            get
            {
                return this.showPageNumbers;
            }

            set
            {
                // The guard also makes UpdateUI's write-back to the check box a no-op, because
                // that write raises ToggleStateChanged and returns here with the same value.
                if (this.showPageNumbers != value)
                {
                    this.showPageNumbers = value;
                    // PropertyChanged is raised before the rebuild here. For Level and
                    // SelectedCaptionLabel, the rebuild happens inside OnPropertyChanged, before
                    // the event.
                    this.OnPropertyChanged("ShowPageNumbers");
                    this.UpdateUI();
                }
            }
        }

        [Browsable(false)]
        public bool RightAlignPageNumbers
        {
            get
            {
                return this.rightAlignPageNumbers;
            }

            set
            {
                if (this.rightAlignPageNumbers != value)
                {
                    this.rightAlignPageNumbers = value;
                    this.OnPropertyChanged("RightAlignPageNumbers");
                    this.UpdateUI();
                }
            }
        }

        public TabStopLeader SelectedTabStopLeader
        {
            get
            {
                return this.tabLeader;
            }
            set
            {
                if (this.tabLeader != value)
                {
                    this.tabLeader = value;
                    this.OnPropertyChanged("SelectedTabStopLeader");
                    this.UpdateUI();
                }
            }
        }

        /// <summary>
        /// A plain auto-property that triggers no rebuild, so it affects the preview only from the
        /// next UpdateUI call. It selects the default Level of 5 only if it is set before OnLoad.
        /// </summary>
        public bool UseTOFStyleForEntries { get; set; }

        [Browsable(false)]
        public int Level
        {
            get
            {
                return this.level;
            }

            set
            {
                // There is no UpdateUI call in this setter because OnPropertyChanged rebuilds the
                // preview for this property name.
                if (this.level != value)
                {
                    this.level = value;
                    this.OnPropertyChanged("Level");
                }
            }
        }

        [Browsable(false)]
        public string SelectedCaptionLabel
        {
            get
            {
                return this.selectedCaptionLabel;
            }

            set
            {
                if (this.selectedCaptionLabel != value)
                {
                    this.selectedCaptionLabel = value;
                    this.OnPropertyChanged("SelectedCaptionLabel");
                }
            }
        }

        #endregion Properties

        #region Methods

        /// <summary>
        /// Rebuilds the preview from scratch: it replaces the document, then writes one paragraph
        /// for each level from 1 to Level, so a Level of 0 or less gives only the trailing blank
        /// lines. Example: level 2 with page numbers right-aligned inserts "Heading", " ", "2\t3"
        /// and a line break. The result is Heading 2 followed by a tab, with 3 at the right tab
        /// stop.
        /// </summary>
        private void UpdateUI()
        {
            this.radRichTextEditorPrintPreview.Document = new RadDocument();
            string captionLabel = this.SelectedCaptionLabel;
            // A null or empty caption falls back to the localized figure caption, which is used
            // only when entries take the table-of-figures style.
            if (string.IsNullOrEmpty(captionLabel))
            {
                captionLabel = LocalizationManager.GetString("Documents_TableofContentsDialog_PrintPreviewFigure");
            }

            for (int i = 1; i <= this.Level; i++)
            {
                StyleDefinition style = null;

                // Figure entries use one style for every level, while heading entries take the
                // table-of-contents style numbered by level.
                if (this.UseTOFStyleForEntries)
                {
                    style = this.radRichTextEditorPrintPreview.Document.StyleRepository.GetValueOrNull(string.Format(RadDocumentDefaultStyles.TofStyleName), true);
                }
                else
                {
                    style = this.radRichTextEditorPrintPreview.Document.StyleRepository.GetValueOrNull(RadDocumentDefaultStyles.GetTocStyleNameByIndex(i), true);
                }

                // Each inserted line break leaves the caret in a new paragraph, so this is the
                // paragraph the current iteration writes into.
                ParagraphLayoutBox currentParagraph = this.radRichTextEditorPrintPreview.Document.CaretPosition.GetCurrentParagraphBox();
                if (currentParagraph == null)
                {
                    // If there is no paragraph box, the rebuild stops here and also skips the
                    // control updates at the end of the method.
                    return;
                }

                Paragraph p = currentParagraph.AssociatedParagraph;
                p.Style = style;

                string suffix = "";
                if (this.ShowPageNumbers)
                {
                    // A space keeps the number next to the entry text; a tab instead pushes it to
                    // the right tab stop added below.
                    suffix = " ";

                    if (this.RightAlignPageNumbers)
                    {
                        suffix = "\t";
                    }

                    // The right tab stop sits 25 short of the editor width, which gives 225 for
                    // the designed width of 250, and uses the chosen leader. It is added even when
                    // the suffix starts with a space.
                    p.TabStops.Add(new TabStop(TabStopType.Right, (double)(this.radRichTextEditorPrintPreview.Width - 25), this.SelectedTabStopLeader));
                    suffix += this.headingLevelToPageNumber[i];
                }

                if (this.UseTOFStyleForEntries)
                {
                    this.radRichTextEditorPrintPreview.RichTextBoxElement.Insert(captionLabel);
                    // Figure entries also get extra spacing after each paragraph.
                    p.SpacingAfter = 10;
                }
                else
                {
                    this.radRichTextEditorPrintPreview.RichTextBoxElement.Insert("Heading");
                }

                this.radRichTextEditorPrintPreview.RichTextBoxElement.Insert(" ");
                // Writes the number i plus the suffix. For example, level 3 with page numbers
                // shown but not right-aligned gives "3 5".
                this.radRichTextEditorPrintPreview.RichTextBoxElement.Insert(i + suffix);
                this.radRichTextEditorPrintPreview.RichTextBoxElement.Insert(Environment.NewLine);
            }

            this.radRichTextEditorPrintPreview.RichTextBoxElement.Insert("\n\n\n\n");
            // Moves the caret back to the start, since the inserts left it at the end.
            this.radRichTextEditorPrintPreview.Document.CaretPosition.MoveToFirstPositionInDocument();

            // The leader drop-down is usable only when page numbers are both shown and
            // right-aligned, and the right-align box only when page numbers are shown.
            this.radDropDownListTabLeader.Enabled = true;
            if (!this.ShowPageNumbers || !this.RightAlignPageNumbers)
            {
                this.radDropDownListTabLeader.Enabled = false;
            }

            // These writes raise the controls' change events, which reach the setters with
            // unchanged values and so do nothing.
            this.radCheckBoxRightAlign.Checked = this.RightAlignPageNumbers;
            this.radCheckBoxShowPageNumbers.Checked = this.ShowPageNumbers;
            this.radDropDownListTabLeader.SelectedValue = this.SelectedTabStopLeader;
            this.radCheckBoxRightAlign.Enabled = this.ShowPageNumbers;
        }

        /// <summary>
        /// The sample data is created first because the setters below already rebuild the preview.
        /// </summary>
        private void InitializeFields()
        {
            this.headingLevelToPageNumber = new Dictionary<int, string>();
            this.headingLevelToPageNumber.Add(1, "1");
            this.headingLevelToPageNumber.Add(2, "3");
            this.headingLevelToPageNumber.Add(3, "5");
            this.headingLevelToPageNumber.Add(4, "7");
            this.headingLevelToPageNumber.Add(5, "10");
            this.headingLevelToPageNumber.Add(6, "12");
            this.headingLevelToPageNumber.Add(7, "14");
            this.headingLevelToPageNumber.Add(8, "15");
            this.headingLevelToPageNumber.Add(9, "21");

            this.tabStopLeaders = new List<Tuple<string, TabStopLeader>>();
            this.tabStopLeaders.Add(new Tuple<string, TabStopLeader>(LocalizationManager.GetString("Documents_TableofContentsDialog_TabLeaderNone"), TabStopLeader.None));
            this.tabStopLeaders.Add(new Tuple<string, TabStopLeader>("..........", TabStopLeader.Dot));
            this.tabStopLeaders.Add(new Tuple<string, TabStopLeader>("--------", TabStopLeader.Hyphen));
            this.tabStopLeaders.Add(new Tuple<string, TabStopLeader>("_____", TabStopLeader.Underscore));
            this.tabStopLeaders.Add(new Tuple<string, TabStopLeader>("∙∙∙∙∙∙∙∙∙∙∙∙∙∙∙", TabStopLeader.MiddleDot));

            this.ShowPageNumbers = true;
            this.RightAlignPageNumbers = true;
            this.Level = 3;
            // Figure mode previews five entries instead of three.
            if (this.UseTOFStyleForEntries)
            {
                this.Level = 5;
            }

            this.SelectedTabStopLeader = TabStopLeader.Dot;
        }

        protected override void OnLoad(EventArgs e)
        {
            // Because defaults are applied here, values given to ShowPageNumbers,
            // RightAlignPageNumbers, Level and SelectedTabStopLeader before loading are
            // overwritten. UseTOFStyleForEntries set earlier still chooses the default Level.
            this.InitializeFields();

            this.radDropDownListTabLeader.DisplayMember = "Item1";
            this.radDropDownListTabLeader.ValueMember = "Item2";
            // Binding the list before selecting lets SelectedValue match an Item2 value in that
            // list.
            this.radDropDownListTabLeader.DataSource = this.tabStopLeaders;
            this.radDropDownListTabLeader.SelectedValue = this.SelectedTabStopLeader;

            this.UpdateUI();
        }
        #endregion Methods

        /// <summary>
        /// Level and SelectedCaptionLabel are rebuilt here because their setters do not call
        /// UpdateUI. The other setters call it themselves, so adding their names here would rebuild
        /// twice.
        /// </summary>
        private void OnPropertyChanged(string propertyName)
        {
            if (propertyName == "Level" || propertyName == "SelectedCaptionLabel")
            {
                this.UpdateUI();
            }

            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        private void radCheckBoxShowPageNumbers_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            this.ShowPageNumbers = this.radCheckBoxShowPageNumbers.IsChecked;
        }

        private void radCheckBoxRightAlign_ToggleStateChanged(object sender, StateChangedEventArgs args)
        {
            this.RightAlignPageNumbers = this.radCheckBoxRightAlign.IsChecked;
        }

        private void radDropDownListTabLeader_SelectedValueChanged(object sender, EventArgs e)
        {
            // Ignores any value that is not a TabStopLeader, such as null while the list has no
            // selection.
            if (this.radDropDownListTabLeader.SelectedValue is TabStopLeader)
            {
                this.SelectedTabStopLeader = (TabStopLeader)this.radDropDownListTabLeader.SelectedValue;
            }
        }
    }
}
