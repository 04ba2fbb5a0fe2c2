using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.RichTextBoxCommands
{
	/// <summary>
	/// Represents a command that moves the current caret position to the next <see cref="Model.Revision"/>. 	
	/// </summary>	
	public class GoToNextRevisionCommand : RichTextBoxCommandBase
	{
		/// <summary>
		/// Initializes a new instance of the <see cref="GoToNextRevisionCommand"/> class.
		/// </summary>
		/// <param name="radRichTextBox">The radRichTextBox to associate the command with.</param>
		public GoToNextRevisionCommand(RadRichTextBox radRichTextBox)
            : base(radRichTextBox)
        { 
        } 

		/// <summary>
		/// Executes the command
		/// </summary>
		/// <param name="parameter">The parameter.</param>
        protected override void ExecuteOverride(object parameter)
        {
            // Availability is not restricted here; with no revisions the editor decides what
            // happens.
            this.AssociatedRichTextBox.GoToNextRevision();
        }
	}
}
