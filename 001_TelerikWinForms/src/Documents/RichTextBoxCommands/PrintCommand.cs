using System;
using Telerik.WinForms.RichTextEditor;
using Telerik.WinForms.Documents.UI;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
    /// <summary>
    /// Implements the command which prints the document.
    /// </summary>
    public class PrintCommand : RichTextBoxCommandBase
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
        /// Initializes a new instance of the <see cref="PrintCommand"/> class.
        /// </summary>
        /// <param name="editor">The associated RichTextEditor instance.</param>
        public PrintCommand(RadRichTextBox editor)
            : base(editor)
        {
        }

        /// <summary>
        /// Gets a value indicating whether this command can be executed in read only document.
        /// </summary>
        protected override bool CanExecuteInReadOnlyMode { get { return true; } }

        /// <summary>
        /// Performs implementation.
        /// </summary>
        /// <param name="parameter">
        /// An instance of the PrintMode enumeration or an instance of a PrintSettings class.
        /// </param>
        protected override void ExecuteOverride(object parameter)
        {
            this.ShowPrintDialog(parameter);
        }

        /// <summary>
        /// Accepts null, a defined PrintMode, a PrintMode name as string, or PrintSettings;
        /// anything else prints nothing.
        /// </summary>
        private void ShowPrintDialog(object parameter)
        {
            // Native is used when the parameter is null.
            PrintMode parameterMode = PrintMode.Native;
            PrintSettings printSettings = null;
            bool parameterValid = false;

            if (parameter == null)
            {
                parameterValid = true;
            }
            else if (parameter is PrintMode && Enum.IsDefined(typeof(PrintMode), parameter))
            {
                parameterMode = (PrintMode)parameter;
                parameterValid = true;
            }
            else if (parameter is string && TelerikUtils.EnumTryParse<PrintMode>((string)parameter, out parameterMode))
            {
                parameterValid = true;
            }
            else if (parameter is PrintSettings)
            {
                // Supplied settings are used as given; the mode is not applied to them.
                printSettings = (PrintSettings)parameter;
                parameterValid = true;
            }

            if (parameterValid)
            {
                if (printSettings == null)
                {
                    // Default settings shrink content to the page size.
                    printSettings = new PrintSettings()
                    {
                        DocumentName = "document",
                        PrintMode = parameterMode,
                        PrintScaling = PrintScaling.ShrinkToPageSize
                    };
                }
                this.AssociatedRichTextBox.Print(printSettings);
            }
        }
    }
}
