/*
 * Shows a modal form where the user creates a bibliographic source for a rich text document, or
 * edits one the document already holds, by choosing its source type, filling one text box per
 * field and giving it a tag name. Show resolves the source from the context, and the form's load
 * step then binds the type list and builds the field rows. Changing the type or the show-all check
 * box rebuilds those rows through the property setters and OnPropertyChanged. Typed field text is
 * kept in uncommittedValues across rebuilds and reaches the source only when OK passes its
 * tag-name checks; Cancel discards it and leaves the source untouched.
 */
namespace Telerik.WinForms.RichTextEditor.RichTextBoxUI.Dialogs {
    using Telerik.WinForms.Documents.Model;
    using Telerik.WinForms.Documents.Model.BibliographicReferences;
    using Telerik.WinControls.UI;
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Drawing;
    using System.Linq;
    using System.Windows;
    using System.Windows.Forms;
    using TelerikMessageBox = Telerik.WinControls.RadMessageBox;

    public class AddNewBibliographicSourceDialog : Telerik.WinControls.UI.RadForm, Telerik.WinForms.Documents.UI.Extensibility.IAddNewBibliographicSourceDialog, INotifyPropertyChanged {
        /// <summary>
        /// Set by each Show call; every later step reads the document, the selected bibliographic
        /// style and the callbacks from it, so UpdateWindowUI and OnLoad must not run before it is
        /// assigned.
        /// </summary>
        Telerik.WinForms.Documents.UI.Extensibility.AddNewBibliographicSourceDialogContext context;
        Telerik.WinForms.Documents.Model.BibliographicReferences.BibliographicSourceType typeOfSource;
        bool showAllBibliographyFields;
        string tagName;
        /// <summary>
        /// The source being filled in: either a fresh empty one or the document's own instance,
        /// which OK then changes in place.
        /// </summary>
        Telerik.WinForms.Documents.Model.BibliographicReferences.BibliographicSource currentBRSource;
        /// <summary>
        /// True when the context named a source the document already has; OK uses it to choose
        /// between adding the source and only updating it, and to relax the tag-name uniqueness
        /// check.
        /// </summary>
        bool isEditingExistingSource;
        /// <summary>
        /// Text typed into the field boxes, keyed by property definition, so values survive when
        /// the rows are torn down and rebuilt; CommitValues writes them to the source and empties
        /// the map.
        /// </summary>
        Dictionary<BibliographicReferencePropertyDefinition, string> uncommittedValues;
        public event PropertyChangedEventHandler PropertyChanged;
        System.ComponentModel.IContainer components = null;
        private Telerik.WinControls.UI.RadLabel radLabel1;
        private Telerik.WinControls.UI.RadDropDownList radDropDownListTypeOfSource;
        private Telerik.WinControls.UI.RadLabel radLabel2;
        private Telerik.WinControls.UI.RadLabel radLabel3;
        private Telerik.WinControls.UI.RadTextBox radTextBoxTagName;
        private Telerik.WinControls.UI.RadButton radButtonOK;
        private Telerik.WinControls.UI.RadButton radButtonCancel;
        private Telerik.WinControls.UI.RadCheckBox radCheckBoxShowAll;
        private Telerik.WinControls.UI.RadScrollablePanel scrollViewer;
        private Telerik.WinControls.UI.RadLabel exampleTextBlock;
        private Telerik.WinControls.UI.RadLabel radLabelTagName;
        private Telerik.WinControls.UI.RadLabel radLabelRecommendedFields;

        public AddNewBibliographicSourceDialog() {
            this.InitializeComponent();
            this.uncommittedValues = new Dictionary<BibliographicReferencePropertyDefinition, string>();
            this.LocalizeStrings();

            // The recommended-field legend is visible only while all fields are listed, because
            // only then are required fields marked with a star.
            this.radLabelRecommendedFields.Visible = this.radCheckBoxShowAll.Checked;
        }

        /// <summary>
        /// Virtual so a subclass can supply its own texts; the legend is built as HTML with the
        /// same red star that AddPropertyToFieldsGridIfNecessary puts before required field names.
        /// </summary>
        protected virtual void LocalizeStrings()
        {
            this.Text = LocalizationManager.GetString("Documents_AddBibliographySource_Header");
            this.radLabel1.Text = LocalizationManager.GetString("Documents_AddBibliographySource_TypeOfSource");
            this.radLabel2.Text = LocalizationManager.GetString("Documents_AddBibliographySource_BibliographyFieldsFor");
            this.radLabel3.Text = LocalizationManager.GetString("Documents_AddBibliographySource_TagName");
            this.radCheckBoxShowAll.Text = LocalizationManager.GetString("Documents_AddBibliographySource_ShowAll");
            this.radLabelRecommendedFields.Text = string.Format("<html><span style=\"color:red\">*</span>{0}", LocalizationManager.GetString("Documents_AddBibliographySource_RecommendedField"));

            this.radButtonOK.Text = LocalizationManager.GetString("Confirm");
            this.radButtonCancel.Text = LocalizationManager.GetString("Cancel");
        }

        /// <summary>
        /// Like the other two properties, the setter raises a change only when the value differs,
        /// which is what stops the property and its control from updating each other without end.
        /// </summary>
        public Telerik.WinForms.Documents.Model.BibliographicReferences.BibliographicSourceType TypeOfSource {
            get {
                return this.typeOfSource;
            }
            set {
                if (this.typeOfSource != value) {
                    this.typeOfSource = value;
                    this.OnPropertyChanged("TypeOfSource");
                }
            }
        }

        public bool ShowAllBibliographyFields {
            get {
                return this.showAllBibliographyFields;
            }
            set {
                if (this.showAllBibliographyFields != value) {
                    this.showAllBibliographyFields = value;
                    this.OnPropertyChanged("ShowAllBibliographyFields");
                }
            }
        }

        public string TagName {
            get {
                return this.tagName;
            }
            set {
                if (this.tagName != value) {
                    this.tagName = value;
                    this.OnPropertyChanged("TagName");
                }
            }
        }

        public void Show(Telerik.WinForms.Documents.UI.Extensibility.AddNewBibliographicSourceDialogContext context, RadRichTextBox owner) {
            this.ShowInternal(context, owner);
        }

        /// <summary>
        /// Owner is the form that hosts the rich text box and the theme is copied from it, so the
        /// dialog centres on that form and matches its look.
        /// </summary>
        void ShowInternal(Telerik.WinForms.Documents.UI.Extensibility.AddNewBibliographicSourceDialogContext context, RadRichTextBox owner) {
            this.Owner = owner.ElementTree.Control.FindForm();

            this.ThemeName = owner.ElementTree.ThemeName;

            this.context = context;
            // Values typed in an earlier showing that was closed without OK or Cancel are dropped.
            this.uncommittedValues.Clear();
            // Setting this to false rebuilds the rows only if it was true before, since the setter
            // ignores an unchanged value.
            this.ShowAllBibliographyFields = false;

            // An empty name and a name the document does not know both lead to a new blank source,
            // so a stale name in the context silently becomes a create operation.
            if (string.IsNullOrEmpty(this.context.BRSourceName) || this.context.Document.GetBibliographicSource(this.context.BRSourceName) == null) {
                this.currentBRSource = new Telerik.WinForms.Documents.Model.BibliographicReferences.BibliographicSource(string.Empty);
                this.isEditingExistingSource = false;
            }
            else {
                this.currentBRSource = this.context.Document.GetBibliographicSource(this.context.BRSourceName);
                this.isEditingExistingSource = true;
            }

            // Setting these pushes the source's values into the tag box and the type list through
            // OnPropertyChanged before the form is shown.
            this.TagName = this.currentBRSource.TagName;
            this.TypeOfSource = this.currentBRSource.SourceType;
            // Blocks until OK or Cancel closes the form; all committing happens inside the button
            // handlers.
            this.ShowDialog();
        }

        /// <summary>
        /// Each pair is the display text and the enum value of one entry, in the order the type
        /// list shows them; OnLoad binds Item1 as display text and Item2 as value.
        /// </summary>
        List<Tuple<string, BibliographicSourceType>> GetSourceTypes() {
            List<Tuple<string, BibliographicSourceType>> result = new List<Tuple<string, BibliographicSourceType>>();

            result.Add(new Tuple<string, BibliographicSourceType>("Book", BibliographicSourceType.Book));
            result.Add(new Tuple<string, BibliographicSourceType>("Book Section", BibliographicSourceType.BookSection));
            result.Add(new Tuple<string, BibliographicSourceType>("Journal Article", BibliographicSourceType.JournalArticle));
            result.Add(new Tuple<string, BibliographicSourceType>("Article in a Periodical", BibliographicSourceType.ArticleInAPeriodical));
            result.Add(new Tuple<string, BibliographicSourceType>("Conference Proceedings", BibliographicSourceType.ConferenceProceedings));
            result.Add(new Tuple<string, BibliographicSourceType>("Report", BibliographicSourceType.Report));
            result.Add(new Tuple<string, BibliographicSourceType>("Web site", BibliographicSourceType.InternetSite));
            result.Add(new Tuple<string, BibliographicSourceType>("Document From Web site", BibliographicSourceType.DocumentFromInternetSite));
            result.Add(new Tuple<string, BibliographicSourceType>("Electronic Source", BibliographicSourceType.ElectronicSource));
            result.Add(new Tuple<string, BibliographicSourceType>("Art", BibliographicSourceType.Art));
            result.Add(new Tuple<string, BibliographicSourceType>("Sound Recording", BibliographicSourceType.SoundRecording));
            result.Add(new Tuple<string, BibliographicSourceType>("Performance", BibliographicSourceType.Performance));
            result.Add(new Tuple<string, BibliographicSourceType>("Film", BibliographicSourceType.Film));
            result.Add(new Tuple<string, BibliographicSourceType>("Interview", BibliographicSourceType.Interview));
            result.Add(new Tuple<string, BibliographicSourceType>("Patent", BibliographicSourceType.Patent));
            result.Add(new Tuple<string, BibliographicSourceType>("Case", BibliographicSourceType.Case));
            result.Add(new Tuple<string, BibliographicSourceType>("Miscellaneous", BibliographicSourceType.Misc));

            return result;
        }

        /// <summary>
        /// Only two wordings depend on the source type: Title reads "Name of Web Page" for both web
        /// site types, and City reads "Place Published" for a Case; any other pair uses the
        /// definition's own display name.
        /// </summary>
        string GetDisplayName(BibliographicReferencePropertyDefinition propertyDefinition) {
            if (propertyDefinition == BibliographicReferencePropertyDefinitions.TitlePropertyDefinition) {
                if (this.TypeOfSource == BibliographicSourceType.InternetSite || this.TypeOfSource == BibliographicSourceType.DocumentFromInternetSite) {
                    return "Name of Web Page";
                }
            }

            if (propertyDefinition == BibliographicReferencePropertyDefinitions.CityPropertyDefinition) {
                if (this.TypeOfSource == BibliographicSourceType.Case) {
                    return "Place Published";
                }
            }

            return propertyDefinition.DisplayName;
        }

        /// <summary>
        /// Adds one label and text box row for a field. Fields the selected style does not require
        /// for the current type are skipped unless all fields are shown.
        /// </summary>
        void AddPropertyToFieldsGridIfNecessary(BibliographicReferencePropertyDefinition propertyDefinition) {
            bool isRequired = this.context.Document.SelectedBibliographicStyle.RequiredFields[this.TypeOfSource].Contains(propertyDefinition);

            if (!this.ShowAllBibliographyFields == true && isRequired == false) {
                return;
            }

            // Rows are placed by counting the labels already present; row n sits at n * 40 plus
            // the control's top margin. For the third row (count 2) the label lands at (10, 87)
            // and the text box at (210, 83).
            int rowsCount = this.scrollViewer.PanelContainer.Controls.OfType<RadLabel>().Count();

            RadLabel label = new RadLabel() {
                Text = "<html>"
            };
            // The star appears only in the show-all view; when just the required fields are listed
            // every row is required, so no row is marked.
            if (isRequired == true && this.ShowAllBibliographyFields) {
                label.Text += "<span style='color:red;'>*</span> ";
            }
            label.Text += GetDisplayName(propertyDefinition);
            label.Margin = new Padding(0, 7, 10, 7);
            label.Location = new System.Drawing.Point(10, rowsCount * 40 + label.Margin.Top);
            label.AutoSize = false;
            label.Width = 200;
            label.TextAlignment = ContentAlignment.MiddleRight;

            RadTextBox textBox = new RadTextBox() {
                Name = propertyDefinition.Name
            };
            textBox.Margin = new Padding(3);
            textBox.Location = new System.Drawing.Point(210, rowsCount * 40 + textBox.Margin.Top);
            textBox.Width = 245;
            // The Tag carries the property definition so the shared TextChanged and GotFocus
            // handlers can tell which field a box belongs to.
            textBox.Tag = propertyDefinition;
            textBox.GotFocus += new EventHandler(this.textBox_GotFocus);

            bool valueInitializedFromUncommittedValues = false;
            // Text typed before a rebuild wins over the source's stored value; it is assigned
            // before TextChanged is attached, so restoring it records nothing new.
            if (this.uncommittedValues.ContainsKey(propertyDefinition)) {
                textBox.Text = this.uncommittedValues[propertyDefinition].ToString();
                valueInitializedFromUncommittedValues = true;
            }

            textBox.TextChanged += new EventHandler(this.textBox_TextChanged);

            // The handler is already attached here, so a stored value written into the box is also
            // recorded in uncommittedValues and written back to the source on OK.
            if (!valueInitializedFromUncommittedValues) {
                var value = this.currentBRSource.GetPropertyValue(propertyDefinition);
                if (value != null) {
                    textBox.Text = value.ToString();
                }
            }


            scrollViewer.Controls.Add(label);
            scrollViewer.Controls.Add(textBox);
        }

        /// <summary>
        /// Rebuilds the field area from scratch for the current type and show-all state.
        /// </summary>
        void UpdateWindowUI() {
            // Handlers are detached before the boxes are cleared so discarded boxes can no longer
            // write into uncommittedValues or the example label.
            foreach (Control control in this.scrollViewer.Controls) {
                if (control is RadTextBox) {
                    control.GotFocus -= this.textBox_GotFocus;
                    ((RadTextBox)control).TextChanged -= this.textBox_TextChanged;
                }
            }

            this.scrollViewer.Controls.Clear();


            int recommenededFieldsCount = this.context.Document.SelectedBibliographicStyle.RequiredFields[this.TypeOfSource].Count;

            // A short required list gets a shorter panel at 30 pixels per field, for example 3
            // fields give a height of 90 and 0 fields give 0; the show-all view, or 5 or more
            // required fields, gets a fixed 150.
            if (recommenededFieldsCount < 5 && this.ShowAllBibliographyFields == false) {
                this.scrollViewer.Height = recommenededFieldsCount * 30;
            }
            else {
                this.scrollViewer.Height = 150;
            }

            foreach (BibliographicReferencePropertyDefinition propertyDefinition in BibliographicReferencePropertyDefinitions.GetFieldsForSourceType(this.TypeOfSource)) {
                AddPropertyToFieldsGridIfNecessary(propertyDefinition);
            }
        }

        /// <summary>
        /// Runs when the form loads, after ShowInternal has set the context and the source.
        /// </summary>
        protected override void OnLoad(EventArgs e) {
            base.OnLoad(e);

            this.radLabelTagName.Text = context.Document.SelectedBibliographicStyle.Name;

            if (this.isEditingExistingSource) {
                this.TypeOfSource = currentBRSource.SourceType;
            }
            else {
                // A new source always starts as a Book, whatever type the blank source carried.
                this.TypeOfSource = BibliographicSourceType.Book;
            }

            this.radDropDownListTypeOfSource.DisplayMember = "Item1";
            this.radDropDownListTypeOfSource.ValueMember = "Item2";
            // The list is bound before its handler is attached, so setting the selection here does
            // not pass back through radDropDownListTypeOfSource_SelectedValueChanged.
            this.radDropDownListTypeOfSource.DataSource = GetSourceTypes();
            this.radDropDownListTypeOfSource.SelectedValue = this.TypeOfSource;
            this.radDropDownListTypeOfSource.SelectedValueChanged += new EventHandler(this.radDropDownListTypeOfSource_SelectedValueChanged);
            this.radCheckBoxShowAll.ToggleStateChanged += new Telerik.WinControls.UI.StateChangedEventHandler(this.radCheckBoxShowAll_ToggleStateChanged);

            this.radTextBoxTagName.TextChanged += new EventHandler(this.radTextBoxTagName_TextChanged);
            // A new source is offered the style's name as its tag; writing the box raises
            // TextChanged, which copies the text into TagName.
            if (!this.isEditingExistingSource) {
                this.radTextBoxTagName.Text = this.context.Document.SelectedBibliographicStyle.Name;
            }

            UpdateWindowUI();
        }

        /// <summary>
        /// Removes the three handlers OnLoad attached, so the two methods form a pair.
        /// </summary>
        protected override void OnClosed(EventArgs e) {
            base.OnClosed(e);
            this.radDropDownListTypeOfSource.SelectedValueChanged -= this.radDropDownListTypeOfSource_SelectedValueChanged;
            this.radCheckBoxShowAll.ToggleStateChanged -= this.radCheckBoxShowAll_ToggleStateChanged;
            this.radTextBoxTagName.TextChanged -= this.radTextBoxTagName_TextChanged;
        }

        void radTextBoxTagName_TextChanged(object sender, EventArgs e) {
            this.TagName = this.radTextBoxTagName.Text;
        }

        void radCheckBoxShowAll_ToggleStateChanged(object sender, Telerik.WinControls.UI.StateChangedEventArgs args) {
            this.ShowAllBibliographyFields = this.radCheckBoxShowAll.Checked;

            this.radLabelRecommendedFields.Visible = this.radCheckBoxShowAll.Checked;
        }

        void radDropDownListTypeOfSource_SelectedValueChanged(object sender, EventArgs e) {
            // The type check ignores a selection whose value is not a source type, such as no
            // selection at all.
            if (this.radDropDownListTypeOfSource.SelectedValue is BibliographicSourceType) {
                this.TypeOfSource = (BibliographicSourceType)this.radDropDownListTypeOfSource.SelectedValue;
            }
        }

#region FieldsGrid event handlers

        /// <summary>
        /// Records the latest text for the field on every keystroke; nothing reaches the source
        /// until OK.
        /// </summary>
        void textBox_TextChanged(object sender, EventArgs e) {
            BibliographicReferencePropertyDefinition propertyDefinition = (BibliographicReferencePropertyDefinition)((RadTextBox)sender).Tag;
            this.uncommittedValues[propertyDefinition] = ((RadTextBox)sender).Text;
        }

        /// <summary>
        /// The example label below the fields shows a sample value for whichever field box has
        /// focus.
        /// </summary>
        void textBox_GotFocus(object sender, EventArgs e) {
            BibliographicReferencePropertyDefinition propertyDefinition = (BibliographicReferencePropertyDefinition)((RadTextBox)sender).Tag;
            this.exampleTextBlock.Text = propertyDefinition.ExampleText;
        }

        void tagNameTextBox_GotFocus(object sender, EventArgs e) {
            this.exampleTextBlock.Text = LocalizationManager.GetString("Documents_AddBibliographySource_TagNameDescription");
        }

        void typeOfSourceComboBox_GotFocus(object sender, EventArgs e) {
            this.exampleTextBlock.Text = string.Empty;
        }

#endregion

#region Buttons event handlers

        /// <summary>
        /// Only the typed text is dropped; the source object and the document are left as they
        /// were.
        /// </summary>
        void cancelButton_Click(object sender, EventArgs e) {
            this.uncommittedValues.Clear();

            this.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.Close();
        }

        /// <summary>
        /// Validates the tag name, writes everything into the source, registers it and closes with
        /// OK. Any failed check shows a message and returns, leaving the form open with its typed
        /// values.
        /// </summary>
        void okButton_Click(object sender, EventArgs e) {
            string parentTagName = this.TagName.Trim();

            if (string.IsNullOrEmpty(parentTagName)) {
                TelerikMessageBox.ThemeName = this.ThemeName;
                TelerikMessageBox.Show(LocalizationManager.GetString("Documents_AddBibliographySource_TagNameNotEmpty"), LocalizationManager.GetString("Documents_AddBibliographySource_Header"));
                return;
            }

            // A new source may not reuse any tag the document already has.
            if (!this.isEditingExistingSource && this.context.Document.GetBibliographicSource(parentTagName) != null) {
                TelerikMessageBox.ThemeName = this.ThemeName;
                TelerikMessageBox.Show(LocalizationManager.GetString("Documents_AddBibliographySource_TagNameUniqe"), LocalizationManager.GetString("Documents_AddBibliographySource_Header"));
                return;
            }

            // An edited source may keep its own tag; only a change to a tag another source already
            // uses is refused. Editing "A1" and keeping "A1" passes, while renaming it to an
            // existing "B2" fails.
            if (this.isEditingExistingSource && this.currentBRSource.TagName != parentTagName && this.context.Document.GetBibliographicSource(parentTagName) != null) {
                TelerikMessageBox.ThemeName = this.ThemeName;
                    TelerikMessageBox.Show(LocalizationManager.GetString("Documents_AddBibliographySource_TagNameUniqe"), LocalizationManager.GetString("Documents_AddBibliographySource_Header"));
                return;
            }
            
            // The trimmed tag is stored, so leading and trailing spaces never reach the document.
            this.currentBRSource.TagName = parentTagName;
            this.currentBRSource.SourceType = this.TypeOfSource;

            this.CommitValues();

            // An edited source is already in the document's collection, so only a new one is
            // added.
            if (!this.isEditingExistingSource) {
                this.context.Document.BibliographicSources.Add(this.currentBRSource);
            }

            if (this.context.CallBackOnClosed != null) {
                this.context.CallBackOnClosed(this.currentBRSource);
            }

            // The citation field points at the source by its final tag name, so it is created only
            // after the tag has been set.
            if (this.context.InsertFieldOnClose) {
                CitationField field = new CitationField();
                field.SourceName = this.currentBRSource.TagName;
                this.context.InsertCitationField(field);
            }

            this.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.Close();
        }

#endregion

        /// <summary>
        /// Writes every recorded field text into the source, then empties the map so a later
        /// showing starts clean.
        /// </summary>
        void CommitValues() {
            foreach (KeyValuePair<BibliographicReferencePropertyDefinition, string> pair in this.uncommittedValues) {
                this.currentBRSource.SetPropertyValue(pair.Key, pair.Value);
            }

            this.uncommittedValues.Clear();
        }

        /// <summary>
        /// Raises PropertyChanged, then mirrors the changed property into its control. Assigning
        /// the value a control already holds does not call back into the setter, because the
        /// setter's equality check stops it. A change of type or show-all state also rebuilds the
        /// field rows, so ticking the check box leads to a single UpdateWindowUI call.
        /// </summary>
        void OnPropertyChanged(string propertyName) {
            if (this.PropertyChanged != null) {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
            if (propertyName == "TypeOfSource") {
                this.radDropDownListTypeOfSource.SelectedValue = this.TypeOfSource;
            }
            else {
                if (propertyName == "ShowAllBibliographyFields") {
                    radCheckBoxShowAll.Checked = this.ShowAllBibliographyFields;
                }
                else {
                    if (propertyName == "TagName") {
                        this.radTextBoxTagName.Text = this.TagName;
                    }
                }
            }
            if (propertyName == "ShowAllBibliographyFields" || propertyName == "TypeOfSource") {
                this.UpdateWindowUI();
            }
        }
        /// <summary> Clean up any resources being used.</summary>
        protected override void Dispose(bool disposing) {
            if (disposing && (this.components != null)) {
                this.components.Dispose();
            }
            base.Dispose(disposing);
        }

        /// <summary>
        /// Builds the fixed controls. OK and Cancel are the form's accept and cancel buttons, so
        /// Enter runs the OK checks and Escape cancels; the tag box and the type list show their
        /// hints through Enter handlers.
        /// </summary>
        private void InitializeComponent() {
            this.radLabel1 = new Telerik.WinControls.UI.RadLabel();
            this.radDropDownListTypeOfSource = new Telerik.WinControls.UI.RadDropDownList();
            this.radLabel2 = new Telerik.WinControls.UI.RadLabel();
            this.radLabel3 = new Telerik.WinControls.UI.RadLabel();
            this.radTextBoxTagName = new Telerik.WinControls.UI.RadTextBox();
            this.radButtonOK = new Telerik.WinControls.UI.RadButton();
            this.radButtonCancel = new Telerik.WinControls.UI.RadButton();
            this.radCheckBoxShowAll = new Telerik.WinControls.UI.RadCheckBox();
            this.scrollViewer = new Telerik.WinControls.UI.RadScrollablePanel();
            this.exampleTextBlock = new Telerik.WinControls.UI.RadLabel();
            this.radLabelTagName = new Telerik.WinControls.UI.RadLabel();
            this.radLabelRecommendedFields = new Telerik.WinControls.UI.RadLabel();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListTypeOfSource)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxTagName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxShowAll)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.scrollViewer)).BeginInit();
            this.scrollViewer.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.exampleTextBlock)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelTagName)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelRecommendedFields)).BeginInit();
            ((System.ComponentModel.ISupportInitialize)(this)).BeginInit();
            this.SuspendLayout();
            // 
            // radLabel1
            // 
            this.radLabel1.Location = new System.Drawing.Point(12, 12);
            this.radLabel1.Name = "radLabel1";
            this.radLabel1.Size = new System.Drawing.Size(81, 18);
            this.radLabel1.TabIndex = 0;
            this.radLabel1.Text = "Type of Source";
            // 
            // radDropDownListTypeOfSource
            // 
            this.radDropDownListTypeOfSource.DropDownStyle = Telerik.WinControls.RadDropDownStyle.DropDownList;
            this.radDropDownListTypeOfSource.Location = new System.Drawing.Point(101, 12);
            this.radDropDownListTypeOfSource.Name = "radDropDownListTypeOfSource";
            this.radDropDownListTypeOfSource.Size = new System.Drawing.Size(223, 20);
            this.radDropDownListTypeOfSource.TabIndex = 0;
            this.radDropDownListTypeOfSource.Enter += new System.EventHandler(this.typeOfSourceComboBox_GotFocus);
            // 
            // radLabel2
            // 
            this.radLabel2.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel2.Location = new System.Drawing.Point(12, 41);
            this.radLabel2.Name = "radLabel2";
            this.radLabel2.Size = new System.Drawing.Size(127, 18);
            this.radLabel2.TabIndex = 1;
            this.radLabel2.Text = "Bibliography Fields for";
            // 
            // radLabel3
            // 
            this.radLabel3.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.radLabel3.Font = new System.Drawing.Font("Segoe UI", 8.25F, System.Drawing.FontStyle.Bold);
            this.radLabel3.Location = new System.Drawing.Point(12, 260);
            this.radLabel3.Name = "radLabel3";
            this.radLabel3.Size = new System.Drawing.Size(58, 18);
            this.radLabel3.TabIndex = 2;
            this.radLabel3.Text = "Tag name";
            // 
            // radTextBoxTagName
            // 
            this.radTextBoxTagName.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.radTextBoxTagName.Location = new System.Drawing.Point(12, 284);
            this.radTextBoxTagName.Name = "radTextBoxTagName";
            this.radTextBoxTagName.Size = new System.Drawing.Size(100, 20);
            this.radTextBoxTagName.TabIndex = 10001;
            this.radTextBoxTagName.Enter += new System.EventHandler(this.tagNameTextBox_GotFocus);
            // 
            // radButtonOK
            // 
            this.radButtonOK.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.radButtonOK.Location = new System.Drawing.Point(326, 310);
            this.radButtonOK.Name = "radButtonOK";
            this.radButtonOK.Size = new System.Drawing.Size(80, 24);
            this.radButtonOK.TabIndex = 10002;
            this.radButtonOK.Text = "&OK";
            this.radButtonOK.Click += new System.EventHandler(this.okButton_Click);
            // 
            // radButtonCancel
            // 
            this.radButtonCancel.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.radButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
            this.radButtonCancel.Location = new System.Drawing.Point(412, 310);
            this.radButtonCancel.Name = "radButtonCancel";
            this.radButtonCancel.Size = new System.Drawing.Size(80, 24);
            this.radButtonCancel.TabIndex = 10003;
            this.radButtonCancel.Text = "&Cancel";
            this.radButtonCancel.Click += new System.EventHandler(this.cancelButton_Click);
            // 
            // radCheckBoxShowAll
            // 
            this.radCheckBoxShowAll.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.radCheckBoxShowAll.Location = new System.Drawing.Point(12, 230);
            this.radCheckBoxShowAll.Name = "radCheckBoxShowAll";
            this.radCheckBoxShowAll.Size = new System.Drawing.Size(161, 18);
            this.radCheckBoxShowAll.TabIndex = 10000;
            this.radCheckBoxShowAll.Text = "Show All Bibliography Fields";
            // 
            // scrollViewer
            // 
            this.scrollViewer.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.scrollViewer.Location = new System.Drawing.Point(12, 64);
            this.scrollViewer.Name = "scrollViewer";
            // 
            // scrollViewer.PanelContainer
            // 
            this.scrollViewer.PanelContainer.Size = new System.Drawing.Size(479, 158);
            this.scrollViewer.Size = new System.Drawing.Size(481, 160);
            this.scrollViewer.TabIndex = 6;
            this.scrollViewer.Text = "radScrollablePanel1";
            // 
            // exampleTextBlock
            // 
            this.exampleTextBlock.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Left)));
            this.exampleTextBlock.AutoSize = false;
            this.exampleTextBlock.Location = new System.Drawing.Point(133, 254);
            this.exampleTextBlock.Name = "exampleTextBlock";
            this.exampleTextBlock.Size = new System.Drawing.Size(357, 50);
            this.exampleTextBlock.TabIndex = 7;
            // 
            // radLabelTagName
            // 
            this.radLabelTagName.Location = new System.Drawing.Point(145, 41);
            this.radLabelTagName.Name = "radLabelTagName";
            this.radLabelTagName.Size = new System.Drawing.Size(100, 18);
            this.radLabelTagName.TabIndex = 10004;
            this.radLabelTagName.Text = "tagNameTextBlock";
            // 
            // radLabelRecommendedFields
            // 
            this.radLabelRecommendedFields.Location = new System.Drawing.Point(283, 230);
            this.radLabelRecommendedFields.Name = "radLabelRecommendedFields";
            this.radLabelRecommendedFields.Size = new System.Drawing.Size(55, 18);
            this.radLabelRecommendedFields.TabIndex = 10005;
            this.radLabelRecommendedFields.Text = "radLabel4";
            // 
            // AddNewBibliographicSourceDialog
            // 
            this.AcceptButton = this.radButtonOK;
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.CancelButton = this.radButtonCancel;
            this.ClientSize = new System.Drawing.Size(502, 341);
            this.Controls.Add(this.radLabelRecommendedFields);
            this.Controls.Add(this.radLabelTagName);
            this.Controls.Add(this.exampleTextBlock);
            this.Controls.Add(this.scrollViewer);
            this.Controls.Add(this.radCheckBoxShowAll);
            this.Controls.Add(this.radButtonCancel);
            this.Controls.Add(this.radButtonOK);
            this.Controls.Add(this.radTextBoxTagName);
            this.Controls.Add(this.radLabel3);
            this.Controls.Add(this.radLabel2);
            this.Controls.Add(this.radDropDownListTypeOfSource);
            this.Controls.Add(this.radLabel1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "AddNewBibliographicSourceDialog";
            this.RootElement.ApplyShapeToControl = true;
            this.ShowIcon = false;
            this.ShowInTaskbar = false;
            this.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent;
            this.Text = "Create Source";
            ((System.ComponentModel.ISupportInitialize)(this.radLabel1)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radDropDownListTypeOfSource)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel2)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabel3)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radTextBoxTagName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonOK)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radButtonCancel)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radCheckBoxShowAll)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.scrollViewer)).EndInit();
            this.scrollViewer.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.exampleTextBlock)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelTagName)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this.radLabelRecommendedFields)).EndInit();
            ((System.ComponentModel.ISupportInitialize)(this)).EndInit();
            this.ResumeLayout(false);
            this.PerformLayout();

        }
    }
}
