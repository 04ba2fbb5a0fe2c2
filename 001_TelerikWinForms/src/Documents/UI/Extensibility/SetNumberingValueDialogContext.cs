/*
 * Applies the set-numbering-value dialog's choice to the list at the caret. It either restarts the
 * list with chosen per-level starting indexes or shifts the numbering by a difference. Both paths
 * work through one RadDocumentEditor created over the rich text box's document at construction.
 */
using System.Text;
using Telerik.WinForms.Documents.History;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.UI.Extensibility
{
    public class SetNumberingValueDialogContext
    {
        private readonly RadDocumentEditor documentEditor;

        public RadRichTextBox RadRichTextBox { get; private set; }

        public SetNumberingValueDialogContext(RadRichTextBox radRichTextBox)
        {
            this.RadRichTextBox = radRichTextBox;
            this.documentEditor = new RadDocumentEditor(this.RadRichTextBox.Document);
        }

        public void StartNewList(int fromNumber)
        {
            // The paragraph holding the caret and its list are looked up before
            // RestartListNumbering runs. If no list matches the paragraph's ListId, only the
            // restart happens.
            Paragraph currentParagraph = this.RadRichTextBox.Document.CaretPosition.GetCurrentParagraphBox().AssociatedParagraph;
            Telerik.WinForms.Documents.Lists.DocumentList documentList = this.RadRichTextBox.Document.ListManager.GetDocumentListById(currentParagraph.ListId);
            using (UndoGroupScope undoGroupScope = new UndoGroupScope(this.documentEditor.Document, LocalizationManager.GetString("Documents_Commands_SetNumberingValueCommand_Name")))
            {
                this.documentEditor.RestartListNumbering();
                if (documentList != null)
                {
                    // The current level gets fromNumber, deeper levels restart at 1, and shallower
                    // levels keep their indexes. For example, [2,3,4] at level 1 with fromNumber 7
                    // becomes [2,7,1].
                    int[] indexOnAllLevels = documentList.GetListItemIndexOnAllLevels(currentParagraph);
                    indexOnAllLevels[currentParagraph.ListLevel] = fromNumber;
                    for (int i = currentParagraph.ListLevel + 1; i < indexOnAllLevels.Length; i++)
                    {
                        indexOnAllLevels[i] = 1;
                    }
                    this.documentEditor.ChangeListStyleStartingIndexes(indexOnAllLevels);
                }
            }
        }

        public void AdvanceValue(int previousParagraphNumber, int fromNumber)
        {
            // Passes the gap rather than the target value. For example, previous 3 and fromNumber
            // 5 give 2.
            int restartIndex = fromNumber - previousParagraphNumber;
            this.documentEditor.SetListNumbering(restartIndex);

        }
    }
}
