/*
 * Keeps a string property and a RadRichTextBox document in sync through a text-based format
 * provider. Setting RichTextBox moves the event subscriptions from the old editor to the new one
 * and imports the current string; later string changes re-import through the string property's
 * change callback. Depending on UpdateSourceTrigger, editor edits or focus loss export the
 * document back into the string while suppressUpdateDocument is raised, so that write does not
 * trigger a re-import. The static attachment helpers let an editor create or reuse a provider
 * stored in an attached property, and release it when that property is cleared.
 */
using Telerik.WinControls;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents;
using System;
using Telerik.WinForms.RichTextEditor;
using System.ComponentModel;
using Telerik.WinForms.Documents.FormatProviders;

namespace Telerik.WinForms.Documents.FormatProviders
{
    public class DataProviderBase : FrameworkElement
    {
        /// <summary>
        /// True only while UpdateString is writing the exported text, so
        /// StringPropertyChangedCallback and UpdateAttachedDataProvider skip re-importing the
        /// document that was just exported.
        /// </summary>
        bool suppressUpdateDocument;
        internal bool SuppressUpdateDocument
        {
            get
            {
                return suppressUpdateDocument;
            }
        }

        /// <summary>
        /// Object that actually holds the string value; it is this instance for the first
        /// constructor, otherwise the owner passed in, and String reads and writes stringProperty
        /// on it.
        /// </summary>
        FrameworkElement propertyOwner;
        RadProperty stringProperty;

        /// <summary>
        /// Defaults to PropertyChanged, so every document change is exported at once unless the
        /// trigger is set to LostFocus.
        /// </summary>
        public static readonly RadProperty UpdateSourceTriggerProperty = RadProperty.Register(
            "UpdateSourceTrigger",
            typeof(DataProviderUpdateSourceTrigger),
            typeof(DataProviderBase),
            new RadPropertyMetadata(
                DataProviderUpdateSourceTrigger.PropertyChanged));

        public static readonly RadProperty RichTextBoxProperty = RadProperty.Register(
            "RichTextBox",
            typeof(RadRichTextBox),
            typeof(DataProviderBase),
            new RadPropertyMetadata(new PropertyChangedCallback(RichTextBoxChangedCallback)));

        public static readonly RadProperty FormatProviderProperty = RadProperty.Register(
            "FormatProvider",
            typeof(ITextBasedDocumentFormatProvider),
            typeof(DataProviderBase),
            new RadPropertyMetadata(null));

        private EventHandler<ValidationErrorEventArgs> errorEventHandler;
        /// <summary>
        /// Holds a validation error that arrived while no editor was attached; Bind replays it to
        /// the next editor and clears it.
        /// </summary>
        private ValidationErrorEventArgs argsForErrorBeforeTheBindingIsDone;

        public DataProviderBase(ITextBasedDocumentFormatProvider formatProvider, RadProperty stringProperty)
        {
            // The null check on the format provider is skipped at design time; the other
            // constructors do not check it.
            if (!TelerikUtils.IsInDesignMode())
            {
                Guard.ThrowExceptionIfNull(formatProvider, "formatProvider");
            }

            this.propertyOwner = this;
            this.FormatProvider = formatProvider;
            this.stringProperty = stringProperty;
        }

        public DataProviderBase(ITextBasedDocumentFormatProvider formatProvider, FrameworkElement propertyOwner, RadProperty stringProperty)
        {
            this.FormatProvider = formatProvider;
            this.propertyOwner = propertyOwner;
            this.stringProperty = stringProperty;
        }

        public DataProviderBase(ITextBasedDocumentFormatProvider formatProvider, RadRichTextBox propertyOwner, RadProperty stringProperty)
            : this(formatProvider, (FrameworkElement)propertyOwner, stringProperty)
        {
        }

        /// <summary>
        /// Only records the error when there is no editor yet; with an editor attached the error is
        /// not stored here.
        /// </summary>
        void DataProviderBase_BindingValidationError(object sender, ValidationErrorEventArgs e)
        {
            if (this.RichTextBox == null)
            {
                this.argsForErrorBeforeTheBindingIsDone = e;
            }
        }

        public DataProviderUpdateSourceTrigger UpdateSourceTrigger
        {
            get
            {
                return (DataProviderUpdateSourceTrigger)this.GetValue(UpdateSourceTriggerProperty);
            }
            set
            {
                this.SetValue(UpdateSourceTriggerProperty, value);
            }
        }

        protected string String
        {
            get
            {
                return (string)propertyOwner.GetValue(stringProperty);
            }
            set
            {
                this.SetValueRespectingOneWayBindings(value);
            }
        }

        /// <summary>
        /// The old editor is unbound before the new one is bound, so handlers never stay attached
        /// to both. UpdateDocument runs last so the new editor gets the current string; with a null
        /// new value it returns at once.
        /// </summary>
        static void RichTextBoxChangedCallback(RadObject sender, RadPropertyChangedEventArgs e)
        {
            var dataProvider = (DataProviderBase)sender;
            var oldRichTextBox = (RadRichTextBox)e.OldValue;
            if (oldRichTextBox != null)
            {
                dataProvider.Unbind(oldRichTextBox);
            }
            var newRichTextBox = (RadRichTextBox)e.NewValue;
            if (newRichTextBox != null)
            {
                dataProvider.Bind(newRichTextBox);
            }
            dataProvider.UpdateDocument();
        }

        public RadRichTextBox RichTextBox
        {
            get
            {
                return (RadRichTextBox)this.GetValue(RichTextBoxProperty);
            }
            set
            {
                this.SetValue(RichTextBoxProperty, value);
            }
        }

        public ITextBasedDocumentFormatProvider FormatProvider
        {
            get
            {
                return (ITextBasedDocumentFormatProvider)this.GetValue(FormatProviderProperty);
            }
            set
            {
                this.SetValue(FormatProviderProperty, value);
            }
        }

        /// <summary>
        /// Registers a string property whose default is empty, so a new provider starts by loading
        /// a blank document, and whose change callback pushes each new value into the editor.
        /// </summary>
        protected static RadProperty CreateStringProperty(string name)
        {
            return RadProperty.Register(name,
                typeof(string),
                typeof(DataProviderBase),
                new RadPropertyMetadata(string.Empty, new PropertyChangedCallback(StringPropertyChangedCallback)));
        }

        protected static void StringPropertyChangedCallback(RadObject sender, RadPropertyChangedEventArgs e)
        {
            var dataProvider = (DataProviderBase)sender;
            // Skips the import when the change came from UpdateString, which would otherwise
            // replace the editor's document with a re-imported copy of itself on every edit.
            if (dataProvider.suppressUpdateDocument == false)
            {
                if (dataProvider.RichTextBox != null)
                {
                    dataProvider.UpdateDocument();
                }
            }
        }

        protected virtual void Bind(RadRichTextBox radRichTextBox)
        {
            // Document replacement and content edits both go to the same handler, so either counts
            // as a change for the PropertyChanged trigger.
            radRichTextBox.DocumentChanged += radRichTextBox_DocumentContentChanged;
            radRichTextBox.DocumentContentChanged += radRichTextBox_DocumentContentChanged;
            radRichTextBox.LostFocus += radRichTextBox_LostFocus;
            // The saved error is raised on the editor once and then cleared, so binding another
            // editor later does not raise it again.
            if (this.argsForErrorBeforeTheBindingIsDone != null)
            {
                radRichTextBox.OnValidationError(this, this.argsForErrorBeforeTheBindingIsDone);
                this.argsForErrorBeforeTheBindingIsDone = null;
            }
        }

        void radRichTextBox_LostFocus(object sender, EventArgs e)
        {
            if (UpdateSourceTrigger == DataProviderUpdateSourceTrigger.LostFocus)
            {
                this.UpdateString();
            }
        }

        void radRichTextBox_DocumentContentChanged(object sender, EventArgs e)
        {
            if (UpdateSourceTrigger == DataProviderUpdateSourceTrigger.PropertyChanged)
            {
                this.UpdateString();
            }
        }

        protected virtual void Unbind(RadRichTextBox radRichTextBox)
        {
            radRichTextBox.DocumentChanged -= radRichTextBox_DocumentContentChanged;
            radRichTextBox.DocumentContentChanged -= radRichTextBox_DocumentContentChanged;
            radRichTextBox.LostFocus -= radRichTextBox_LostFocus;
        }

        public virtual void UpdateDocument()
        {
            if (this.RichTextBox == null)
            {
                return;
            }

            // A null or empty string yields a new empty document rather than an import call.
            if (this.String != null && this.String != string.Empty)
            {
                try
                {
                    RadDocument importedDocument = this.FormatProvider.Import(this.String);
                    this.OnSetupDocument(importedDocument);
                    this.RichTextBox.Document = importedDocument;
                }
                catch (Exception exception)
                {
                    // Any import failure raises ImportException with a blank document as the
                    // default. A handler may replace DocumentToLoad, and whatever it holds
                    // afterwards is loaded. SetupDocument is not raised on this path.
                    var args = new DataProviderImportExceptionEventArgs(exception, new RadDocument());
                    this.OnImportException(args);
                    this.RichTextBox.Document = args.DocumentToLoad;
                }
            }
            else
            {
                var document = new RadDocument();
                this.OnSetupDocument(document);
                this.RichTextBox.Document = document;
            }
        }

        /// <summary>
        /// Exports the editor's document into String. The flag is raised before the write and
        /// lowered in finally, so it resets even when export throws. Any failure, including having
        /// no editor attached, leaves String empty.
        /// </summary>
        public virtual void UpdateString()
        {
            try
            {
                this.suppressUpdateDocument = true;

                this.String = this.FormatProvider.Export(this.RichTextBox.Document);
            }
            catch
            {
                this.String = "";
            }
            finally
            {
                this.suppressUpdateDocument = false;
            }
        }

        #region Binding One-Way Behavior
        /// <summary>
        /// Writes to the owner object, not necessarily this instance, so the callbacks registered
        /// for stringProperty on that owner fire.
        /// </summary>
        protected void SetValueRespectingOneWayBindings(string value)
        {
            this.propertyOwner.SetValue(this.stringProperty, value);
        }
        #endregion

        #region Editor Attachment
        /// <summary>
        /// Does nothing unless dependencyObject is a RadRichTextBox. The first call creates a
        /// provider through the factory and stores it with the setter. Later calls reuse the stored
        /// provider and re-import the document, unless that provider is in the middle of
        /// UpdateString.
        /// </summary>
        public static void UpdateAttachedDataProvider(
            RadObject dependencyObject,
            Func<RadRichTextBox, DataProviderBase> formatProviderFactory,
            Func<RadObject, DataProviderBase> getAttachedDataProvider,
            Action<RadObject, DataProviderBase> setAttachedDataProvider,
            RadProperty attachedDataProviderProperty,
            object newValue)
        {
            var richTextBox = dependencyObject as RadRichTextBox;

            if (richTextBox != null)
            {
                var dataProvider = getAttachedDataProvider(dependencyObject);

                if (dataProvider == null)
                {
                    dataProvider = formatProviderFactory(richTextBox);
                    setAttachedDataProvider(dependencyObject, dataProvider);
                }
                else
                {
                    if (dataProvider.SuppressUpdateDocument == false)
                    {
                        dataProvider.UpdateDocument();
                    }
                }
            }
        }

        /// <summary>
        /// Only clearing the attached value is handled: the old provider's RichTextBox is set to
        /// null, which unsubscribes it from the editor through RichTextBoxChangedCallback.
        /// Replacing one provider with another does nothing here.
        /// </summary>
        public static void OnAttachedDataProviderPropertyChanged(RadObject dependencyObject, RadPropertyChangedEventArgs e)
        {
            if (e.OldValue != null && e.NewValue == null)
            {
                var oldDataProvider = (DataProviderBase)e.OldValue;
                oldDataProvider.RichTextBox = null;
            }
        }
        #endregion

        protected event EventHandler StringChanged;

        protected virtual void OnStringChanged()
        {
            if (null != StringChanged)
            {
                this.StringChanged(this, EventArgs.Empty);
            }
        }

        public event EventHandler<SetupDocumentEventArgs> SetupDocument;

        /// <summary>
        /// Raised with the document before it is assigned to the editor, so handlers can adjust it
        /// first.
        /// </summary>
        protected virtual void OnSetupDocument(RadDocument document)
        {
            if (null != this.SetupDocument)
            {
                this.SetupDocument(this, new SetupDocumentEventArgs(document));
            }
        }

        public event EventHandler<DataProviderImportExceptionEventArgs> ImportException;

        protected virtual void OnImportException(DataProviderImportExceptionEventArgs args)
        {
            if (this.ImportException != null)
            {
                this.ImportException(this, args);
            }
        }
    }

    /// <summary>
    /// Carries an import failure; DocumentToLoad is settable so a handler can choose what the
    /// editor shows instead.
    /// </summary>
    public class DataProviderImportExceptionEventArgs : EventArgs
    {
        public Exception Exception { get; private set; }

        public RadDocument DocumentToLoad { get; set; }

        public DataProviderImportExceptionEventArgs(Exception exception, RadDocument documentToLoad)
        {
            this.Exception = exception;
            this.DocumentToLoad = documentToLoad;
        }
    }
}
