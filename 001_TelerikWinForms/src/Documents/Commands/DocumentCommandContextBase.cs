using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Selection;

namespace Telerik.WinForms.Documents.Commands {
	/// <summary>
	/// The execution context for a command.
	/// </summary>
	internal abstract class DocumentCommandContextBase {
		/// <summary>
		/// This flag is separate from IsFirstExecution so that initialization happens once even if
		/// the first run fails.
		/// </summary>
		private bool isContextInitalizedBeforeFirstExecution;
		/// <summary>
		/// Gets the document on which the command is being executed.
		/// </summary>
		public RadDocument Document {
			get;
			private set;
		}
		/// <summary>
		/// Gets or sets <see cref="DocumentPosition"/> before execution.
		/// </summary>
		public DocumentPosition CaretPositionBefore {
			get;
			set;
		}

		/// <summary>
		/// Gets or sets <see cref="DocumentPosition"/> after execution.
		/// </summary>
		public DocumentPosition CaretPositionAfter {
			get;
			set;
		}
		/// <summary>
		/// Gets or sets the selection before execution.
		/// </summary>
		public DocumentSelection SelectionBefore {
			get;
			set;
		}
		/// <summary>
		/// Gets or sets the selection after execution.
		/// </summary>
		public DocumentSelection SelectionAfter {
			get;
			set;
		}
		/// <summary>
		/// Gets or sets the track changes context before execution.
		/// </summary>
		public RevisionInfo RevisionInfo {
			get;
			set;
		}
		/// <summary>
		/// Gets whether this is the first time the command is being executed.
		/// </summary>
		public bool IsFirstExecution {
			get;
			private set;
		}
		/// <summary>
		/// Gets whether the document history is enabled when the command was first executed.
		/// </summary>
		public bool IsHistoryEnabled {
			get;
			private set;
		}
		/// <summary>
		/// Gets or sets whether this command needs to track changes to the document.
		/// </summary>
		public bool ShouldTrackChanges {
			get;
			set;
		}

		/// <summary>
		/// Gets the text displayed on redo/undo button when this command is in the is in the undo/redo history.
		/// </summary>
		public virtual string DisplayText {
			get {
				return string.Empty;
			}
		}

		/// <summary>
		/// Gets whether variables <see cref="DocumentCommandContextBase.SelectionBefore"/>, <see cref="DocumentCommandContextBase.SelectionAfter"/>,
		/// <see cref="DocumentCommandContextBase.CaretPositionBefore"/>, <see cref="DocumentCommandContextBase.CaretPositionAfter"/>
		/// should be saved before and after the execution.
		/// </summary>
		public virtual bool ShouldSaveCaretPositionAndSelection {
			get {
				return true;
			}
		}

		public DocumentCommandContextBase(RadDocument document) {
			this.IsFirstExecution = true;
			this.Document = document;
			// Track-changes state is captured when the context is built, so toggling it later does
			// not affect this command.
			this.ShouldTrackChanges = document.IsTrackChangesEnabled;
		}

		internal void OnExecuting() {
			if (!this.isContextInitalizedBeforeFirstExecution) {
				// History state is recorded at the first execution, not at construction.
				this.IsHistoryEnabled = this.Document.History.IsEnabled;
				this.InitializeContextBeforeFirstExecute();
				this.isContextInitalizedBeforeFirstExecution = true;
			}
		}

		internal void OnExecuted() {
			// This is only called after a successful execute, never after undo.
			this.IsFirstExecution = false;
		}

		protected virtual void InitializeContextBeforeFirstExecute() { }
	}
}
