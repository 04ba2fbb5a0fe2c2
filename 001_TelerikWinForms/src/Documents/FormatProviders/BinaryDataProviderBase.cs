/*
 * Keeps a RadRichTextBox document in sync with a byte list held in a RadProperty, converting
 * through an IDocumentFormatProvider. Setting the RichTextBox moves the event subscriptions from
 * the old box to the new one, then imports the current bytes. A change of the bytes property
 * reimports them, unless the change came from this provider's own export. In the other direction,
 * the box's document and focus events export the document back into the bytes, at the moment
 * chosen by UpdateSourceTrigger. The bytes may live on the provider itself or on another
 * RadObject, such as the box, which the static attached-provider helpers rely on.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.FormatProviders
{
    public class BinaryDataProviderBase: FrameworkElement
    {
        #region Properties

        /// <summary>
        /// Defaults to PropertyChanged, so every edit or replacement of the document is exported at
        /// once. LostFocus waits until the box loses focus, and Explicit leaves export to whoever
        /// calls UpdateBytes.
        /// </summary>
        public static readonly RadProperty UpdateSourceTriggerProperty =
            RadProperty.Register("UpdateSourceTrigger", typeof(DataProviderUpdateSourceTrigger), typeof(BinaryDataProviderBase),
            new RadPropertyMetadata(DataProviderUpdateSourceTrigger.PropertyChanged));

        /// <summary>
        /// Its change callback rebinds the events and reimports the bytes, so assigning a box is
        /// enough to connect it.
        /// </summary>
        public static readonly RadProperty RichTextBoxProperty =
            RadProperty.Register("RichTextBox", typeof(RadRichTextBox), typeof(BinaryDataProviderBase),
            new RadPropertyMetadata(RichTextBoxChangedCallback));

        /// <summary>
        /// Has no change callback, so a new format provider takes effect only at the next import or
        /// export.
        /// </summary>
        public static readonly RadProperty FormatProviderProperty =
            RadProperty.Register("FormatProvider", typeof(IDocumentFormatProvider), typeof(BinaryDataProviderBase),
            new RadPropertyMetadata(null));

        #endregion

        /// <summary>
        /// True only while UpdateBytes writes the exported bytes, so the bytes change callback does
        /// not reimport the document that was just exported.
        /// </summary>
        bool suppressUpdateDocument;

        RadObject propertyOwner;
        RadProperty bytesProperty;

        public BinaryDataProviderBase(IDocumentFormatProvider formatProvider, RadProperty bytesProperty)
        {
            this.propertyOwner = this;
            this.FormatProvider = formatProvider;
            this.bytesProperty = bytesProperty;
        }

        /// <summary>
        /// Keeps the bytes on an external owner, such as the box whose document is kept in sync.
        /// </summary>
        public BinaryDataProviderBase(IDocumentFormatProvider formatProvider, RadObject propertyOwner, RadProperty bytesProperty)
        {
            this.FormatProvider = formatProvider;
            this.propertyOwner = propertyOwner;
            this.bytesProperty = bytesProperty;
        }

        /// <summary>
        /// The cast makes the call pick the RadObject overload instead of this one.
        /// </summary>
        public BinaryDataProviderBase(IDocumentFormatProvider formatProvider, RadRichTextBox propertyOwner, RadProperty stringProperty): this(formatProvider, (RadObject)propertyOwner, stringProperty)
        {
        }

        /// <summary>
        /// While no box is attached, keeps the latest validation error so that Bind can pass it on
        /// later; a newer error replaces an older one.
        /// </summary>
        private void BinaryDataProviderBase_BindingValidationError(object sender, WinControls.RichTextEditor.UI.ValidationErrorEventArgs e)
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

        internal bool SuppressUpdateDocument
        {
            get
            {
                return this.suppressUpdateDocument;
            }
        }

        /// <summary>
        /// Reads and writes the owner's bytes property, so a write goes through that property's
        /// change handling on the owner.
        /// </summary>
        protected IList<byte> Bytes
        {
            get
            {
                return (IList<byte>)this.propertyOwner.GetValue(this.bytesProperty);
            }
            set
            {
                this.SetValueRespectingOneWayBindings(value);
            }
        }

        /// <summary>
        /// Detaches from the old box before attaching to the new one, so a replaced box stops
        /// driving exports. The import at the end runs even when the new value is null.
        /// </summary>
        private static void RichTextBoxChangedCallback(RadObject sender, RadPropertyChangedEventArgs e)
        {
            BinaryDataProviderBase provider = (BinaryDataProviderBase)sender;

            RadRichTextBox oldRichTextBox = (RadRichTextBox)e.OldValue;
            if (oldRichTextBox != null)
            {
                provider.Unbind(oldRichTextBox);
            }

            RadRichTextBox newRichTextBox = (RadRichTextBox)e.NewValue;
            if (newRichTextBox != null)
            {
                provider.Bind(newRichTextBox);
            }

            provider.UpdateDocument();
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

        /// <summary>
        /// Registers a byte list property, default null, whose changes go to
        /// BytesPropertyChangedCallback.
        /// </summary>
        protected static RadProperty CreateBytesProperty(string name)
        {
            return RadProperty.Register(name, typeof(IList<byte>), typeof(BinaryDataProviderBase), new RadPropertyMetadata(null, BytesPropertyChangedCallback));
        }

        /// <summary>
        /// Reimports only when a box is attached and the change did not come from UpdateBytes;
        /// otherwise every export would reload the same document into the box.
        /// </summary>
        protected static void BytesPropertyChangedCallback(RadObject sender, RadPropertyChangedEventArgs e)
        {
            BinaryDataProviderBase provider = (BinaryDataProviderBase)sender;
            if (!provider.suppressUpdateDocument && provider.RichTextBox != null)
            {
                provider.UpdateDocument();
            }
        }

        public IDocumentFormatProvider FormatProvider
        {
            get
            {
                return (IDocumentFormatProvider)this.GetValue(FormatProviderProperty);
            }
            set
            {
                this.SetValue(FormatProviderProperty, value);
            }
        }

        /// <summary>
        /// DocumentChanged and DocumentContentChanged share one handler, so replacing the document
        /// and editing it both export. A validation error stored before binding is passed to the
        /// box once and then cleared.
        /// </summary>
        protected virtual void Bind(RadRichTextBox radRichTextBox)
        {
            radRichTextBox.DocumentChanged += radRichTextBox_DocumentContentChanged;
            radRichTextBox.DocumentContentChanged += radRichTextBox_DocumentContentChanged;
            radRichTextBox.LostFocus += radRichTextBox_LostFocus;
            if (this.argsForErrorBeforeTheBindingIsDone != null)
            {
                radRichTextBox.OnValidationError(this, this.argsForErrorBeforeTheBindingIsDone);
                this.argsForErrorBeforeTheBindingIsDone = null;
            }
        }

        /// <summary>
        /// Exports only under the LostFocus trigger; under Explicit neither handler exports.
        /// </summary>
        private void radRichTextBox_LostFocus(object sender, EventArgs e)
        {
            if (this.UpdateSourceTrigger == DataProviderUpdateSourceTrigger.LostFocus)
            {
                this.UpdateBytes();
            }
        }

        private void radRichTextBox_DocumentContentChanged(object sender, EventArgs e)
        {
            if (this.UpdateSourceTrigger == DataProviderUpdateSourceTrigger.PropertyChanged)
            {
                this.UpdateBytes();
            }
        }

        protected virtual void Unbind(RadRichTextBox radRichTextBox)
        {
            radRichTextBox.DocumentChanged -= radRichTextBox_DocumentContentChanged;
            radRichTextBox.DocumentContentChanged -= radRichTextBox_DocumentContentChanged;
            radRichTextBox.LostFocus -= radRichTextBox_LostFocus;
        }

        /// <summary>
        /// Non-empty bytes are imported, while null or empty bytes give a new empty document. In
        /// both cases SetupDocument is raised on the new document before the box receives it.
        /// </summary>
        public virtual void UpdateDocument()
        {
            if (this.Bytes != null && this.Bytes.Count > 0)
            {
                try
                {
                    // A byte array is used as is; any other IList, such as a List of 3 bytes, is
                    // copied into a new 3-byte array.
                    byte[] bytes = this.Bytes as byte[];
                    if (bytes == null && this.Bytes != null)
                    {
                        bytes = this.Bytes.ToArray();
                    }
                    // Any exception from the import, from SetupDocument handlers or from the
                    // assignment goes to the catch, including one caused by a null FormatProvider.
                    RadDocument newDocument = this.FormatProvider.Import(bytes);
                    this.OnSetupDocument(newDocument);
                    this.RichTextBox.Document = newDocument;
                }
                catch (Exception ex)
                {
                    // Reported only when a box is attached. ImportException handlers get the
                    // exception and an empty fallback document, and whatever DocumentToLoad holds
                    // after they run is loaded.
                    if (this.RichTextBox != null)
                    {
                        DataProviderImportExceptionEventArgs args = new DataProviderImportExceptionEventArgs(ex, new RadDocument());
                        this.OnImportException(args);
                        this.RichTextBox.Document = args.DocumentToLoad;
                    }
                }
            }
            else if (this.RichTextBox != null)
            {
                RadDocument newDocument = new RadDocument();
                this.OnSetupDocument(newDocument);
                this.RichTextBox.Document = newDocument;
            }
        }

        /// <summary>
        /// The flag is set first so the resulting bytes change does not reimport. If the export
        /// fails, including when there is no box or no provider, the bytes become an empty array,
        /// which a later import turns into an empty document. The flag is cleared in finally, so an
        /// exception cannot leave reimport blocked.
        /// </summary>
        public virtual void UpdateBytes()
        {
            try
            {
                this.suppressUpdateDocument = true;
                this.Bytes = this.FormatProvider.Export(this.RichTextBox.Document);
            }
            catch
            {
                this.Bytes = new byte[0];
            }
            finally
            {
                this.suppressUpdateDocument = false;
            }
        }

        protected void SetValueRespectingOneWayBindings(IList<byte> value)
        {
            this.propertyOwner.SetValue(this.bytesProperty, value);
        }

        protected event System.EventHandler BytesChanged;

        protected virtual void OnBytesChanged()
        {
            if (BytesChanged != null)
            {
                BytesChanged(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Ignores objects that are not a RadRichTextBox. On the first call the factory builds a
        /// provider for the box and the setter stores it. Later calls reimport, unless the change
        /// came from that provider's own export.
        /// </summary>
        internal static void UpdateAttachedDataProvider(RadObject dependencyObject, Func<RadRichTextBox, BinaryDataProviderBase> formatProviderFactory, Func<RadObject, BinaryDataProviderBase> getAttachedDataProvider, Action<RadObject, BinaryDataProviderBase> setAttachedDataProvider, RadProperty attachedDataProviderProperty, object newValue)
        {
            RadRichTextBox radRichTextBox = dependencyObject as RadRichTextBox;
            if (radRichTextBox != null)
            {
                BinaryDataProviderBase provider = getAttachedDataProvider(dependencyObject);
                if (provider == null)
                {
                    provider = formatProviderFactory(radRichTextBox);
                    setAttachedDataProvider(dependencyObject, provider);
                }
                else if (!provider.SuppressUpdateDocument)
                {
                    provider.UpdateDocument();
                }
            }
        }
        /// <summary>
        /// Clearing an attached provider detaches its box; through RichTextBoxChangedCallback this
        /// removes the event subscriptions, so the old provider stops exporting.
        /// </summary>
        internal static void OnAttachedDataProviderPropertyChanged(RadObject dependencyObject, RadPropertyChangedEventArgs e)
        {
            if (e.OldValue != null && e.NewValue == null)
            {
                BinaryDataProviderBase provider = (BinaryDataProviderBase)e.OldValue;
                provider.RichTextBox = null;
            }
        }

        private WinControls.RichTextEditor.UI.ValidationErrorEventArgs argsForErrorBeforeTheBindingIsDone;

        private EventHandler<WinControls.RichTextEditor.UI.ValidationErrorEventArgs> errorEventHandler;

        /// <summary>
        /// Raised with each new document before it is given to the box, so handlers can prepare it.
        /// </summary>
        public event EventHandler<SetupDocumentEventArgs> SetupDocument;

        protected virtual void OnSetupDocument(RadDocument document)
        {
            if (SetupDocument != null)
            {
                SetupDocument(this, new SetupDocumentEventArgs(document));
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
}
