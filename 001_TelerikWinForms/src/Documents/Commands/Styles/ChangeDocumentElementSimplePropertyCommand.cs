/*
 * Makes an undoable change to one property of a single document element, reading and writing it
 * through the getter and setter delegates passed to the constructor. The element is found by the
 * context's hierarchical index on every pass, so execute and undo act on whichever element is now
 * at that place in the document. Before executing, the getter stores the old value; execute sets
 * the new value inside a structure change and can then select the element, while undo sets the old
 * value back.
 */
using System;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Commands.Styles
{
    internal class ChangeDocumentElementSimplePropertyCommand<TElement, TProperty> : UndoableDocumentCommandBase<ChangeDocumentElementSimplePropertyCommandContext<TElement, TProperty>>
        where TElement: DocumentElement
    {
        readonly Func<TElement, TProperty> propertyGetter;
        readonly Action<TElement, TProperty> propertySetter;

        public ChangeDocumentElementSimplePropertyCommand(Func<TElement, TProperty> getter, Action<TElement, TProperty> setter)
        {
            this.propertyGetter = getter;
            this.propertySetter = setter;
        }

        protected override void PreserveStateBeforeExecute(ChangeDocumentElementSimplePropertyCommandContext<TElement, TProperty> context)
        {
            TElement element = context.ElementIndex.GetElement<TElement>(context.Document);

            context.OldValue = propertyGetter(element);
        }

        protected override void ExecuteOverride(ChangeDocumentElementSimplePropertyCommandContext<TElement, TProperty> context)
        {
            TElement element = context.ElementIndex.GetElement<TElement>(context.Document);

            context.Document.BeginStructureChange();
            propertySetter(element, context.NewValue);
            context.Document.EndStructureChange(true);

            if (context.ShouldSelectElement)
            {
                SelectElement(context.Document, element);
            }
        }

        protected override void UndoOverride(ChangeDocumentElementSimplePropertyCommandContext<TElement, TProperty> context)
        {
            TElement element = context.ElementIndex.GetElement<TElement>(context.Document);

            context.Document.BeginStructureChange();
            propertySetter(element, context.OldValue);
            context.Document.EndStructureChange(true);
        }

        private void SelectElement(RadDocument doc, DocumentElement element)
        {
            doc.Selection.Clear();

            // An element inside a floating block is selected through that block, so the whole
            // block ends up selected.
            if (element.Parent is FloatingBlock)
            {
                element = element.Parent;
            }

            DocumentPosition startPosition = new DocumentPosition(doc);
            startPosition.MoveToStartOfDocumentElement(element);

            DocumentPosition endPosition = new DocumentPosition(startPosition);
            endPosition.MoveToEndOfDocumentElement(element);
            // The end moves one position past the element's end so the selection takes in the
            // element; the caret is put at that end.
            endPosition.MoveToNext();

            doc.CaretPosition.MoveToPosition(endPosition);

            doc.Selection.AddSelectionStart(startPosition);
            doc.Selection.AddSelectionEnd(endPosition);
        }
    }
}
