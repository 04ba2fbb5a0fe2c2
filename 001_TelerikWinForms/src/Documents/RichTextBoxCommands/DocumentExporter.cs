/*
 * Exports a document to a file the user picks. ShowSaveDialog builds the dialog filter and returns
 * the chosen file's extension and an open stream. Save then looks up a format provider by that
 * extension, configures it from the editor and exports into the stream.
 * GetFormatProviderByExtension resolves the provider and builds an error text when none is found.
 * Every failure is first raised through the editor's OnCommandError, and a message box is shown
 * only if no handler marks the error handled.
 */
using System;
using System.IO;
using System.Linq;
using Telerik.WinControls;
using Telerik.WinControls.RichTextEditor.UI;
using Telerik.WinForms.Documents.FormatProviders;
using Telerik.WinForms.Documents.FormatProviders.Pdf;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    internal static class DocumentExporter
    {
        internal static bool ShowSaveDialog(string exportFormat, out string extension, out Stream output)
        {
            System.Windows.Forms.SaveFileDialog saveFileDialog = new System.Windows.Forms.SaveFileDialog();

            // A string containing '|' is used as a ready-made dialog filter, such as
            // "Word|*.docx". Anything else, including null, is treated as a format name and turned
            // into a filter from the registered providers.
            if (exportFormat != null && exportFormat.Contains("|"))
            {
                saveFileDialog.Filter = exportFormat;
            }
            else
            {
                saveFileDialog.Filter = FormatProviderToFilterConverter.GetFilter(DocumentFormatProvidersManager.FormatProviders, false, false, exportFormat);
            }

            bool? result = saveFileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK;
            if (result == true)
            {
                extension = System.IO.Path.GetExtension(saveFileDialog.FileName);
                // The stream is returned open; Save disposes it through its using block.
                output = saveFileDialog.OpenFile();

                return true;
            }

            extension = null;
            output = null;
            return false;
        }

        internal static void Save(RadDocument document, Stream output, string extension, RadRichTextBox radRichTextBox)
        {
            string errorMessage;
            IDocumentFormatProvider provider = GetFormatProviderByExtension(extension, out errorMessage);
            if (provider == null)
            {
                //If the command error is not handled, then show a message box.
                CommandErrorEventArgs errorArgs = new CommandErrorEventArgs(new InvalidOperationException(errorMessage));
                radRichTextBox.OnCommandError(errorArgs);
                if (!errorArgs.Handled)
                {
                    RadMessageBox.Show(LocalizationManager.GetString("Documents_SaveCommand_UnsupportedFileFormat"));
                }

                return;
            }

            IUIElementMeasuringFormatProvider uiMeasuringProvider = provider as IUIElementMeasuringFormatProvider;
            if (uiMeasuringProvider != null)
            {
                uiMeasuringProvider.MeasuringPanel = radRichTextBox.MeasuringPanel;
            }

            var pdfFormatProvider = provider as IConfigurablePdfFormatProvider;
            if (pdfFormatProvider != null)
            {
                // Comments go into the PDF as native annotations only while the editor is showing
                // comments; otherwise none are exported.
                pdfFormatProvider.ExportSettings.CommentsExportMode = radRichTextBox.ShowComments ? PdfCommentsExportMode.NativeAnnotations : PdfCommentsExportMode.None;
            }

            try
            {
                // Save takes ownership of the output stream, which is disposed here whether or not
                // Export throws.
                using (output)
                {
                    provider.Export(document, output);

                    RichTextBoxAnalyticsHelper.TraceSaveDocument(radRichTextBox, extension);
                }
            }
            catch (Exception ex)
            {
                CommandErrorEventArgs errorArgs = new CommandErrorEventArgs(ex);
                radRichTextBox.OnCommandError(errorArgs);
                if (!errorArgs.Handled)
                {
                    RadMessageBox.Show(LocalizationManager.GetString("Documents_SaveCommand_UnableToSaveFile"));
                }
            }
        }

        internal static IDocumentFormatProvider GetFormatProviderByExtension(string extension, out string errorMessage)
        {
            IDocumentFormatProvider provider = DocumentFormatProvidersManager.GetProviderByExtension(extension);
            if (provider == null)
            {
                System.Text.StringBuilder builder = new System.Text.StringBuilder();
                builder.Append("Unable to find format provider for extension: ").Append(extension).Append(".");
                // If FormatProviderUtils knows an assembly for the extension, the message asks for
                // that reference too. An example is "Unable to find format provider for extension:
                // .docx. Please add reference to <name> assembly."
                string assemblyName = FormatProviderUtils.GetAssemblyNameByExtension(extension);
                if (assemblyName != null)
                {
                    builder.Append(" Please add reference to ").Append(assemblyName).Append(" assembly.");
                }

                errorMessage = builder.ToString();
            }
            else
            {
                // errorMessage is null exactly when a provider is returned, so callers test the
                // provider rather than the message.
                errorMessage = null;
            }

            return provider;
        }
    }
}
