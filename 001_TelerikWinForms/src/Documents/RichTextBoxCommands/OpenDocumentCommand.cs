using System;
using System.Text;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.RichTextEditor;
using System.IO;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents;
using Telerik.WinControls;
using Telerik.WinForms.Documents.RichTextBoxCommands.ContextListeners;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command which opens <see cref="OpenFileDialog"/> and 
    /// imports the selected document.
    /// </summary>
    public class OpenDocumentCommand : RichTextBoxCommandBase
    {
        /// <summary>
        /// Gets a value indicating whether this command can be executed in the context
        /// of read only range in the document.
        /// </summary>
        protected override bool CanExecuteInReadOnlyRange { get { return true; } }

        /// <summary>
        /// For internal purposes.
        /// </summary>
        protected override CanExecuteBehaviorInProtectedDocument CanExecuteBehaviorInProtectedDocument { get { return CanExecuteBehaviorInProtectedDocument.Always; } }

        /// <summary>
        /// Initializes a new instance of the <see cref="OpenDocumentCommand"/> class.
        /// </summary>
        /// <param name="editor">The associated RichTextEditor instance.</param>
        public OpenDocumentCommand(RadRichTextBox editor)
            : base(editor)
        {
            // This instance serves as a template; each execution builds its own dialog from it.
            this.OpenFileDialog = new System.Windows.Forms.OpenFileDialog();
        }

        /// <summary>
        /// Gets or sets the <see cref="OpenFileDialog"/> instance used to show the dialog with the file system.
        /// </summary>
        public System.Windows.Forms.OpenFileDialog OpenFileDialog { get; set; }

        /// <summary>
        /// Performs implementation.
        /// </summary>
        /// <param name="parameter">
        /// A dialog filter string (containing "|"), or a value used to build the filter
        /// from the registered format providers.
        /// </param>
        protected override void ExecuteOverride(object parameter)
        {
            OpenFileDialog dialog = new OpenFileDialog(this.OpenFileDialog);
            string stringParameter = parameter as string;
            // Only a string containing "|" is taken as a ready filter; any other value, including
            // null, is passed on to build the filter from the registered providers.
            if (stringParameter != null && stringParameter.Contains("|"))
            {
                dialog.Filter = stringParameter;
            }
            else
            {
                dialog.Filter = Utils.FormatProviderToFilterConverter.GetFilter(DocumentFormatProvidersManager.FormatProviders, true, true, stringParameter);
            }

            if (dialog.ShowDialog())
            {
                // The provider lookup is keyed by lower-case extension, so "DOCX" and "docx"
                // resolve to the same provider.
                string extension = System.IO.Path.GetExtension(dialog.SafeFileName).ToLower();
                IDocumentFormatProvider provider = DocumentFormatProvidersManager.GetProviderByExtension(extension);
                // No registered provider handles this extension; the error is reported and nothing
                // is imported.
                if (provider == null)
                {
                    StringBuilder errorBuilder = new StringBuilder();
                    errorBuilder.Append("Unable to find format provider for extension: ").Append(extension).Append(" .");
                    // When the providing assembly is known, the message names it so the caller
                    // knows which reference to add.
                    string assemblyName = FormatProviderUtils.GetAssemblyNameByExtension(extension);
                    if (assemblyName != null)
                    {
                        errorBuilder.Append(" Please add reference to ").Append(assemblyName).Append(" assembly.");
                    }
                    CommandErrorEventArgs args = new CommandErrorEventArgs(new InvalidOperationException(errorBuilder.ToString()));
                    // Subscribers to the command error can mark it handled to suppress the default
                    // message box.
                    this.AssociatedRichTextBox.OnCommandError(args);
                    if (!args.Handled)
                    {
                        RadMessageBox.Show(LocalizationManager.GetString("Documents_OpenDocumentCommand_UnsupportedFileFormat"));
                    }
                    // Returns before opening the file, so an unsupported format never touches the
                    // stream.
                    return;
                }

                try
                {
                    using (var input = dialog.OpenFile())
                    {
                        // The current document is replaced only after import succeeds, so a failed
                        // import leaves it unchanged.
                        RadDocument newDocument = provider.Import(input);

                        this.AssociatedRichTextBox.Document = newDocument;

                        RichTextBoxAnalyticsHelper.TraceOpenDocument(this.AssociatedRichTextBox, extension);
                    }
                }
                catch (IOException ex)
                {
                    CommandErrorEventArgs args = new CommandErrorEventArgs(ex);
                    this.AssociatedRichTextBox.OnCommandError(args);

                    if (!args.Handled)
                    {
                        RadMessageBox.Show(LocalizationManager.GetString("Documents_OpenDocumentCommand_TheFileIsLocked"));
                    }
                }
                catch (Exception ex)
                {
                    CommandErrorEventArgs args = new CommandErrorEventArgs(ex);
                    this.AssociatedRichTextBox.OnCommandError(args);
                    if (!args.Handled)
                    {
                        RadMessageBox.Show(LocalizationManager.GetString("Documents_OpenDocumentCommand_TheFileCannotBeOpened"));
                    }
                }
            }
        }
    }
}
