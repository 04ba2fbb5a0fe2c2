/*
 * Extends the document selection when the caret moves by keyboard with Shift held.
 * HandleDocumentCaretPositionChanging must run before each caret move to record where the caret
 * was. HandleDocumentCaretPositionChanged then runs after the move and grows the selection from
 * that point to the new caret.
 */
using System.Runtime.CompilerServices;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;


namespace Telerik.WinForms.Documents.Selection
{
	public class KeyboardSelectionHandler
	{
		private readonly RadDocument document;

		/// <summary>
		/// Set to false while the document is being modified or its layout boxes are not built, so
		/// that a stale snapshot never starts a selection.
		/// </summary>
		private bool isLastPositionValid;
		private readonly DocumentPosition lastCaretPosition;

		public KeyboardSelectionHandler(RadDocument document)
		{
			this.document = document;
			this.lastCaretPosition = new DocumentPosition(document.CaretPosition, false);
		}


		/// <summary>
		/// An empty selection is anchored at the caret's position before the move. Otherwise only
		/// the end moves and the existing anchor is kept.
		/// </summary>
		private void UpdateSelection()
		{
			if (document.Selection.IsEmpty)
			{
				document.Selection.AddSelectionStart(this.lastCaretPosition);
				document.Selection.AddSelectionEndInternal(document.CaretPosition, true);
			}
			else
			{
				document.Selection.AddSelectionEndInternal(document.CaretPosition, true);
			}
		}


		public void HandleDocumentCaretPositionChanging(bool shiftPressed)
		{
			if (document.IsModifyingDocument || !document.DocumentLayoutBox.AreLayoutBoxesCreatedFromContent)
			{
				this.isLastPositionValid = false;
				return;
			}

			this.lastCaretPosition.MoveToPosition(document.CaretPosition);
			this.isLastPositionValid = true;
		}

		public void HandleDocumentCaretPositionChanged(bool isSelectionInProgress, bool shiftPressed)
		{
			if (document.IsModifyingDocument || !document.DocumentLayoutBox.AreLayoutBoxesCreatedFromContent)
			{
				this.isLastPositionValid = false;
				return;
			}

			if (isSelectionInProgress)
			{
				return;
			}

			if (shiftPressed && this.isLastPositionValid)
			{
				UpdateSelection();
			}
		}
	}
}
