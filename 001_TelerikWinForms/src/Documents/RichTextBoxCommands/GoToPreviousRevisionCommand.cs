using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
	/// <summary>
	/// Represents a command that moves the current caret position to the previous <see cref="Model.Revision"/>. 	
	/// </summary>	
	public class GoToPreviousRevisionCommand : RichTextBoxCommandBase
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="GoToPreviousRevisionCommand"/> class.
		/// </summary>
		/// <param name="radRichTextBox">The radRichTextBox to associate the command with.</param>
		public GoToPreviousRevisionCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        { 
        } 

		/// <summary>
		/// Executes the command
		/// </summary>
		/// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // No enable check is overridden; the base command rules apply.
            this.AssociatedRichTextBox.GoToPreviousRevision();
        }
	}
}
