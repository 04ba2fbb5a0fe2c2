/*
 * Runs a modal source manager for a rich text document. It lists the document's bibliographic
 * sources, opens the edit or new-source dialog, deletes the selected source, and previews it in
 * the document's selected bibliographic style. Show stores the context, binds the list to the
 * document's source collection and hooks selection changes, then blocks in ShowDialog. Selection
 * changes, the edit dialog's callback and a delete that empties the collection each rebuild the
 * preview through UpdateEditorText. Every handler reads the context, so Show must run before any
 * of them.
 */
using System;
using System.Linq;
using Telerik.WinControls.UI;
using Telerik.WinControls.UI.Data;
using Telerik.WinForms.Documents.UI.Extensibility;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.BibliographicReferences;
using System.Windows.Forms;

namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs
{
    public class ManageBibliographicSourcesDialog : RadForm, IManageBibliographicSourcesDialog
    {
        /// <summary>
        /// Built once per type from the localized prefix, with the style name filled into {0} by
        /// Show.
        /// </summary>
        static string BibliographicStyleTextBlockPattern = LocalizationManager.GetString("Documents_ManageBibliographicSource_Preview") + " " + "({0}):";
        /// <summary>
        /// Assigned in Show and read by every handler and by UpdateEditorText.
        /// </summary>
        ManageBibliographicSourcesDialogContext context;

        public ManageBibliographicSourcesDialog()
        {
            InitializeComponent();
            this.LocalizeStrings();
        }

        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_ManageBibliographicSources_Header");

            this.radLabelBibliographicStyle.Text = LocalizationManager.GetString("Documents_ManageBibliographicSources_PreviewExample");
            this.radButtonNew.Text = LocalizationManager.GetString("Documents_ManageBibliographicSources_New");
            this.radButtonEdit.Text = LocalizationManager.GetString("Documents_ManageBibliographicSources_Edit");
            this.radButtonDelete.Text = LocalizationManager.GetString("Documents_ManageBibliographicSources_Delete");
            this.radButtonClose.Text = LocalizationManager.GetString("Documents_ManageBibliographicSources_Close");
        }

        public void Show( ManageBibliographicSourcesDialogContext context )
        {
            this.context = context;

            this.ThemeName = context.RadRichTextBox.ElementTree.ThemeName;
            // Replaces the generic label text set in LocalizeStrings with the prefix and the
            // current style's name.
            this.radLabelBibliographicStyle.Text = string.Format( BibliographicStyleTextBlockPattern, this.context.RadRichTextBox.Document.SelectedBibliographicStyle.Name );

            // Clears the old binding before DisplayMember and the new DataSource are set.
            this.radListControlSources.DataSource = null;

            this.radListControlSources.DisplayMember = "SourceListDisplayString";
            this.radListControlSources.DataSource = this.context.RadRichTextBox.Document.BibliographicSources;
            this.radListControlSources.SelectedIndexChanged += this.sourcesListBox_SelectionChanged;

            // An empty collection has no selected value, so the preview is reset to a blank
            // document instead.
            if( this.context.RadRichTextBox.Document.BibliographicSources.Count == 0 )
            {
                this.UpdateEditorText( null );
                
            }
            else
            {
                this.UpdateEditorText( ( BibliographicSource )this.radListControlSources.SelectedValue );
                
            }

            // Blocks until the dialog closes, so the handlers run while this call is still active.
            this.ShowDialog();
        }

        /// <summary>
        /// A null source shows an empty document. Otherwise a new document gets a citation label
        /// and the style's citation text, then the style's bibliography paragraph.
        /// </summary>
        void UpdateEditorText( BibliographicSource source )
        {
            if( source == null )
            {
                this.radRichTextEditor.RichTextBoxElement.Document = new RadDocument();
                return;
            }

            string citation = this.context.RadRichTextBox.Document.SelectedBibliographicStyle.GetCitation( source );
            Paragraph bibliographyRecord = this.context.RadRichTextBox.Document.SelectedBibliographicStyle.GetBibliographyRecord( source );

            RadDocument document = new RadDocument();
            document.InsertPublicSubstitute( LocalizationManager.GetString("Documents_ManageBlibliographicSources_Citation"), new StyleDefinition() );
            document.InsertPublicSubstitute( citation, new StyleDefinition() );

            // Each insert goes before the current first child, so the break is added first and the
            // label lands ahead of it. For children [A, B] the result is [Break, A, B] and then
            // [Label, Break, A, B]. An empty record gets no label.
            if( bibliographyRecord.Children.Count > 0 )
            {
                var start = bibliographyRecord.Children.ElementAt( 0 );
                bibliographyRecord.Children.AddBefore( start, new Break( BreakType.LineBreak ) );

                start = bibliographyRecord.Children.ElementAt( 0 );
                bibliographyRecord.Children.AddBefore( start, new Span( LocalizationManager.GetString("Documents_ManageBlibliographicSources_BibliographyEntry") ) );
            }

            // The record paragraph is added to the first section after the citation text inserted
            // above.
            document.Sections.First.Children.Add( bibliographyRecord );

            this.radRichTextEditor.RichTextBoxElement.Document = document;
        }

        /// <summary>
        /// Enter and Escape both reach this button through AcceptButton and CancelButton, and this
        /// handler sets the result to OK.
        /// </summary>
        void CloseButton_Click( object sender, EventArgs e )
        {
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        void editSourceButton_Click( object sender, EventArgs e )
        {
            if( this.radListControlSources.SelectedItem == null )
            {
                return;
            }

            BibliographicSource selectedSource = ( BibliographicSource )this.radListControlSources.SelectedValue;
            // Passes UpdateEditorText as the callback so the preview can refresh after the source
            // is edited.
            this.context.RadRichTextBox.ShowAddNewBibliographicSourceDialog( selectedSource.TagName, false, this.UpdateEditorText );
        }

        void newSourceButton_Click( object sender, EventArgs e )
        {
            // No callback is passed, so this dialog does not refresh its own preview after a new
            // source is added.
            this.context.RadRichTextBox.ShowAddNewBibliographicSourceDialog( null, false, null );
        }

        /// <summary>
        /// Removes the source from the document's collection. Only when none remain is the preview
        /// cleared here; otherwise refreshing is left to the selection-change handler.
        /// </summary>
        void deleteSourceButton_Click( object sender, EventArgs e )
        {
            if( this.radListControlSources.SelectedValue != null )
            {
                BibliographicSource selectedSource = ( BibliographicSource )this.radListControlSources.SelectedValue;
                this.context.RadRichTextBox.Document.BibliographicSources.Remove( selectedSource );

                if( this.context.RadRichTextBox.Document.BibliographicSources.Count == 0 )
                {
                    this.UpdateEditorText( null );
                }
            }
        }

        void sourcesListBox_SelectionChanged( object sender, EventArgs e )
        {
            // Skips the case with no selected item, so a null is never cast and previewed.
            if( this.radListControlSources.SelectedItem == null )
            {
                return;
            }

            BibliographicSource selectedSource = ( BibliographicSource )this.radListControlSources.SelectedValue;
            this.UpdateEditorText( selectedSource );
        }

        /// <summary>
        /// Releases the components container when disposing, then lets the form dispose its
        /// controls.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }
       
        #region Windows Form Designer generated code
        private void InitializeComponent()
        {
            this.radListControlSources = new Telerik.WinControls.UI.RadListControl();
            this.radButtonClose = new Telerik.WinControls.UI.RadButton();
            this.radButtonEdit = new Telerik.WinControls.UI.RadButton();
            this.radButtonNew = new Telerik.WinControls.UI.RadButton();
            this.radButtonDelete = new Telerik.WinControls.UI.RadButton();
            this.radLabelBibliographicStyle = new Telerik.WinControls.UI.RadLabel();
            this.radRichTextEditor = new Telerik.WinControls.UI.RadRichTextEditor();
            ((System.ComponentModel.ISupportInitialize)(this.radListControlSources)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonClose)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonEdit)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonNew)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDelete)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBibliographicStyle)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditor)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radListControlSources
            // 
            this.radListControlSources.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.radListControlSources.Location = new System.Drawing.Point(0, 3);
            this.radListControlSources.Name = "radListControlSources";
            this.radListControlSources.Size = new System.Drawing.Size(548, 151);
            this.radListControlSources.TabIndex = 0;
            this.radListControlSources.Text = "radListControl1";
            // 
            // radButtonClose
            // 
            this.radButtonClose.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Right)));
            this.radButtonClose.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonClose.Location = new System.Drawing.Point(468, 344);
            this.radButtonClose.Name = "radButtonClose";
            this.radButtonClose.Size = new System.Drawing.Size(80, 24);
            this.radButtonClose.TabIndex = 6;
            this.radButtonClose.Text = "&Close";
            this.radButtonClose.Click += new System.EventHandler(this.CloseButton_Click);
            // 
            // radButtonEdit
            // 
            this.radButtonEdit.Location = new System.Drawing.Point(0, 160);
            this.radButtonEdit.Name = "radButtonEdit";
            this.radButtonEdit.Size = new System.Drawing.Size(80, 24);
            this.radButtonEdit.TabIndex = 1;
            this.radButtonEdit.Text = "&Edit...";
            this.radButtonEdit.Click += new System.EventHandler(this.editSourceButton_Click);
            // 
            // radButtonNew
            // 
            this.radButtonNew.Location = new System.Drawing.Point(86, 160);
            this.radButtonNew.Name = "radButtonNew";
            this.radButtonNew.Size = new System.Drawing.Size(80, 24);
            this.radButtonNew.TabIndex = 2;
            this.radButtonNew.Text = "&New...";
            this.radButtonNew.Click += new System.EventHandler(this.newSourceButton_Click);
            // 
            // radButtonDelete
            // 
            this.radButtonDelete.Location = new System.Drawing.Point(172, 160);
            this.radButtonDelete.Name = "radButtonDelete";
            this.radButtonDelete.Size = new System.Drawing.Size(80, 24);
            this.radButtonDelete.TabIndex = 3;
            this.radButtonDelete.Text = "&Delete";
            this.radButtonDelete.Click += new System.EventHandler(this.deleteSourceButton_Click);
            // 
            // radLabelBibliographicStyle
            // 
            this.radLabelBibliographicStyle.Location = new System.Drawing.Point(0, 190);
            this.radLabelBibliographicStyle.Name = "radLabelBibliographicStyle";
            this.radLabelBibliographicStyle.Size = new System.Drawing.Size(191, 18);
            this.radLabelBibliographicStyle.TabIndex = 7;
            this.radLabelBibliographicStyle.Text = "Preview (APA Fifth Edition): EXAMPLE";
            // 
            // radRichTextEditor
            // 
            this.radRichTextEditor.Anchor = ((System.Windows.Forms.AnchorStyles)(((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.radRichTextEditor.Location = new System.Drawing.Point(0, 214);
            this.radRichTextEditor.Name = "radRichTextEditor";
            this.radRichTextEditor.Size = new System.Drawing.Size(548, 124);
            this.radRichTextEditor.TabIndex = 4;
            this.radRichTextEditor.Text = "radRichTextEditor1";
            // 
            // ManageBibliographicSourcesDialog
            // 
            this.AcceptButton = this.radButtonClose;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.radButtonClose;
            this.ClientSize = new System.Drawing.Size(549, 370);
            this.Controls.Add(this.radRichTextEditor);
            this.Controls.Add(this.radLabelBibliographicStyle);
            this.Controls.Add(this.radButtonDelete);
            this.Controls.Add(this.radButtonNew);
            this.Controls.Add(this.radButtonEdit);
            this.Controls.Add(this.radButtonClose);
            this.Controls.Add(this.radListControlSources);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "ManageBibliographicSourcesDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Source Manager";
            ((System.ComponentModel.ISupportInitialize)(this.radListControlSources)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonClose)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonEdit)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonNew)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonDelete)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelBibliographicStyle)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radRichTextEditor)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
        #endregion

        private System.ComponentModel.IContainer components;
        /// <summary>
        /// Bound in Show to the document's source collection, showing each source's
        /// SourceListDisplayString.
        /// </summary>
        private RadListControl radListControlSources;
        private RadButton radButtonClose;
        private RadButton radButtonEdit;
        private RadButton radButtonNew;
        private RadButton radButtonDelete;
        private RadLabel radLabelBibliographicStyle;
        private RadRichTextEditor radRichTextEditor;
    }
}
