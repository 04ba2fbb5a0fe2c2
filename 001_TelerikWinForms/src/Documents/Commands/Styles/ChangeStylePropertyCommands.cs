/*
 * Generic undoable commands that set one style property on a set of document elements, with
 * contexts for paragraphs, sections, tables, table rows, table cells and the whole document. A
 * context carries the new value in a ValueBox, or no box to clear the elements' own values. It
 * also names the elements, and falls back to its default elements when none were given.
 * PreserveStateBeforeExecute records each element's current value under its index path from the
 * root. When those records exist, execution finds the elements through the paths and sets or
 * clears the value, and undo writes each recorded value back through the same setter.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;

namespace Telerik.WinForms.Documents.Commands.Styles
{
	/// <summary>
	/// A property value, or its absence (a null box): an absent value clears the element's own
	/// value so that the style's value shows again.
	/// </summary>
	internal class ValueBox<T>
	{
		/// <summary>
		/// The wrapped value may itself be null or default. Only a missing box, not a null inside
		/// one, means clear.
		/// </summary>
		public ValueBox(T value)
		{
			this.Value = value;
		}

		public T Value { get; private set; }
	}

	/// <summary>
	/// The context of a style property change on several elements: the elements given, or by
	/// default those of the selection (the caret's when nothing is selected).
	/// </summary>
	internal abstract class ChangeElementsStylePropertyCommandContext<TElement, TProperty> : ChangeStylePropertyCommandContext<TProperty>
		where TElement : DocumentElement
	{
		/// <summary>
		/// Null means no elements were given, and GetElements then uses GetDefaultElements.
		/// </summary>
		private readonly IEnumerable<TElement> elements;

		protected ChangeElementsStylePropertyCommandContext(RadDocument document, TProperty newValue, IEnumerable<TElement> elements)
			: base(document, new ValueBox<TProperty>(newValue))
		{
			this.elements = elements;
		}

		/// <summary>A context without a value: the command clears the elements' local values.</summary>
		protected ChangeElementsStylePropertyCommandContext(RadDocument document, IEnumerable<TElement> elements)
			: base(document, null)
		{
			this.elements = elements;
		}

		public IEnumerable<TElement> GetElements()
		{
			// Each call builds a new list, and without given elements it asks for the default
			// elements again, so two calls can differ if the selection changed in between. ToList
			// fixes the result, so a lazy query is not re-run while the document is being changed.
			return (this.elements ?? this.GetDefaultElements()).ToList();
		}

		/// <summary>
		/// Supplies the elements used when none were given. Each element type below chooses its
		/// own: selected paragraphs, sections, tables, rows of selected cells, selected cells, or
		/// the document.
		/// </summary>
		protected abstract IEnumerable<TElement> GetDefaultElements();
	}

	/// <summary>
	/// Sets one style property on each element of the context through the getter and setter it
	/// was made with; undo writes back each element's old value, found again by its index.
	/// </summary>
	internal abstract class ChangeElementsStylePropertyCommand<TElement, TProperty, TContext> : UndoableDocumentCommandBase<TContext>
		where TElement : DocumentElement
		where TContext : ChangeElementsStylePropertyCommandContext<TElement, TProperty>
	{
		/// <summary>
		/// Null for properties without a definition. In that case a missing value reaches the
		/// setter as default(TProperty) instead of being cleared.
		/// </summary>
		private readonly IStylePropertyDefinition propertyDefinition;
		private readonly Func<TElement, TProperty> getter;
		private readonly Action<TElement, TProperty> setter;

		protected ChangeElementsStylePropertyCommand(IStylePropertyDefinition propertyDefinition, Func<TElement, TProperty> getter, Action<TElement, TProperty> setter)
		{
			this.propertyDefinition = propertyDefinition;
			this.getter = getter;
			this.setter = setter;
		}

		protected override void PreserveStateBeforeExecute(TContext context)
		{
			// A new map for each call. An element listed twice is recorded once, under its index
			// path.
			context.IndexToOldValues = new Dictionary<HierarchicalIndex, ValueBox<TProperty>>();
			foreach (TElement element in context.GetElements())
			{
				// The getter runs before any element is changed, so each recorded value is the one
				// the element had at the start.
				context.IndexToOldValues[GetIndex(element)] = new ValueBox<TProperty>(this.getter(element));
			}
		}

		/// <summary>
		/// When old values were recorded, the elements come from their index paths rather than from
		/// the context, so the set changed is the set that undo restores. Paths that no longer
		/// resolve are dropped. Without recorded values, the context's elements are used.
		/// </summary>
		protected override void ExecuteOverride(TContext context)
		{
			// A redo finds the elements of the first execution again by their indexes.
			IEnumerable<TElement> elements = context.IndexToOldValues != null
				? context.IndexToOldValues.Keys.Select(index => index.GetElement<TElement>(context.Document)).Where(e => e != null).ToList()
				: context.GetElements();

			context.Document.BeginStructureChange();
			foreach (TElement element in elements)
			{
				// There are three cases. No box with a definition clears the element's own value.
				// No box without a definition calls the setter with default(TProperty), for
				// example a null style name. A box calls the setter with its value, even when that
				// value is null.
				if (context.NewValue == null && this.propertyDefinition != null)
				{
					this.propertyDefinition.ClearValue(element);
				}
				else
				{
					this.setter(element, context.NewValue == null ? default(TProperty) : context.NewValue.Value);
				}
			}

			context.Document.EndStructureChange(true);
		}

		protected override void UndoOverride(TContext context)
		{
			context.Document.BeginStructureChange();
			foreach (KeyValuePair<HierarchicalIndex, ValueBox<TProperty>> oldValue in context.IndexToOldValues)
			{
				// Paths are resolved against the current document, and an element that is no
				// longer found keeps its current value.
				TElement element = oldValue.Key.GetElement<TElement>(context.Document);
				if (element != null)
				{
					// Undo goes through the setter, not ClearValue, and writes the value the
					// getter returned before the change.
					this.setter(element, oldValue.Value.Value);
				}
			}

			context.Document.EndStructureChange(true);
		}

		/// <summary>
		/// Same path building as for spans: child indexes from the top element down, with the
		/// parentless root adding nothing. For the document itself the path is empty.
		/// </summary>
		private static HierarchicalIndex GetIndex(DocumentElement element)
		{
			List<int> path = new List<int>();
			for (DocumentElement current = element; current != null && current.Parent != null; current = current.Parent)
			{
				path.Insert(0, current.ChildIndex);
			}

			return new HierarchicalIndex(path.ToArray());
		}
	}
}

namespace Telerik.WinForms.Documents.Commands.Styles.Paragraphs
{
	internal class ChangeParagraphStylePropertyCommandContext<TProperty> : ChangeElementsStylePropertyCommandContext<Paragraph, TProperty>
	{
		/// <summary>
		/// Leaves the elements null, so the selected paragraphs are used. A null value here is
		/// boxed and therefore set, not cleared; this context has no constructor that clears.
		/// </summary>
		public ChangeParagraphStylePropertyCommandContext(RadDocument document, TProperty newValue)
			: this(document, newValue, null)
		{
		}

		public ChangeParagraphStylePropertyCommandContext(RadDocument document, TProperty newValue, IEnumerable<Paragraph> elements)
			: base(document, newValue, elements)
		{
		}

		protected override IEnumerable<Paragraph> GetDefaultElements()
		{
			return CommandHelper.GetSelectedParagraphs(this.Document);
		}
	}

	internal class ChangeParagraphStylePropertyCommand<TProperty> : ChangeElementsStylePropertyCommand<Paragraph, TProperty, ChangeParagraphStylePropertyCommandContext<TProperty>>
	{
		public ChangeParagraphStylePropertyCommand(IStylePropertyDefinition propertyDefinition, Func<Paragraph, TProperty> getter, Action<Paragraph, TProperty> setter)
			: base(propertyDefinition, getter, setter)
		{
		}
	}
}

namespace Telerik.WinForms.Documents.Commands.Styles.Sections
{
	internal class ChangeSectionStylePropertyCommandContext<TProperty> : ChangeElementsStylePropertyCommandContext<Section, TProperty>
	{
		public ChangeSectionStylePropertyCommandContext(RadDocument document, TProperty newValue)
			: this(document, newValue, null)
		{
		}

		public ChangeSectionStylePropertyCommandContext(RadDocument document, TProperty newValue, IEnumerable<Section> elements)
			: base(document, newValue, elements)
		{
		}

		/// <summary>Clears the sections' own values, so they take the document's.</summary>
		public ChangeSectionStylePropertyCommandContext(RadDocument document, IEnumerable<Section> elements)
			: base(document, elements)
		{
		}

		protected override IEnumerable<Section> GetDefaultElements()
		{
			return CommandHelper.GetSelectedSections(this.Document);
		}
	}

	internal class ChangeSectionStylePropertyCommand<TProperty> : ChangeElementsStylePropertyCommand<Section, TProperty, ChangeSectionStylePropertyCommandContext<TProperty>>
	{
		public ChangeSectionStylePropertyCommand(IStylePropertyDefinition propertyDefinition, Func<Section, TProperty> getter, Action<Section, TProperty> setter)
			: base(propertyDefinition, getter, setter)
		{
		}
	}
}

namespace Telerik.WinForms.Documents.Commands.Styles.Tables
{
	internal class ChangeTableStylePropertyCommandContext<TProperty> : ChangeElementsStylePropertyCommandContext<Table, TProperty>
	{
		public ChangeTableStylePropertyCommandContext(RadDocument document, TProperty newValue)
			: this(document, newValue, null)
		{
		}

		public ChangeTableStylePropertyCommandContext(RadDocument document, TProperty newValue, IEnumerable<Table> elements)
			: base(document, newValue, elements)
		{
		}

		protected override IEnumerable<Table> GetDefaultElements()
		{
			return CommandHelper.GetSelectedTables(this.Document);
		}
	}

	internal class ChangeTableStylePropertyCommand<TProperty> : ChangeElementsStylePropertyCommand<Table, TProperty, ChangeTableStylePropertyCommandContext<TProperty>>
	{
		public ChangeTableStylePropertyCommand(IStylePropertyDefinition propertyDefinition, Func<Table, TProperty> getter, Action<Table, TProperty> setter)
			: base(propertyDefinition, getter, setter)
		{
		}
	}
}

namespace Telerik.WinForms.Documents.Commands.Styles.TableRows
{
	internal class ChangeTableRowStylePropertyCommandContext<TProperty> : ChangeElementsStylePropertyCommandContext<TableRow, TProperty>
	{
		public ChangeTableRowStylePropertyCommandContext(RadDocument document, TProperty newValue)
			: this(document, newValue, null)
		{
		}

		public ChangeTableRowStylePropertyCommandContext(RadDocument document, TProperty newValue, IEnumerable<TableRow> elements)
			: base(document, newValue, elements)
		{
		}

		protected override IEnumerable<TableRow> GetDefaultElements()
		{
			// A row appears once however many of its cells are selected. Cells in rows r0, r0 and
			// r1 give rows r0 and r1, because Distinct drops the repeats.
			return CommandHelper.GetSelectedTableCells(this.Document).Select(c => c.Row).Distinct();
		}
	}

	internal class ChangeTableRowStylePropertyCommand<TProperty> : ChangeElementsStylePropertyCommand<TableRow, TProperty, ChangeTableRowStylePropertyCommandContext<TProperty>>
	{
		public ChangeTableRowStylePropertyCommand(IStylePropertyDefinition propertyDefinition, Func<TableRow, TProperty> getter, Action<TableRow, TProperty> setter)
			: base(propertyDefinition, getter, setter)
		{
		}
	}
}

namespace Telerik.WinForms.Documents.Commands.Styles.TableCells
{
	internal class ChangeTableCellStylePropertyCommandContext<TProperty> : ChangeElementsStylePropertyCommandContext<TableCell, TProperty>
	{
		public ChangeTableCellStylePropertyCommandContext(RadDocument document, TProperty newValue)
			: this(document, newValue, null)
		{
		}

		public ChangeTableCellStylePropertyCommandContext(RadDocument document, TProperty newValue, IEnumerable<TableCell> elements)
			: base(document, newValue, elements)
		{
		}

		protected override IEnumerable<TableCell> GetDefaultElements()
		{
			return CommandHelper.GetSelectedTableCells(this.Document);
		}
	}

	internal class ChangeTableCellStylePropertyCommand<TProperty> : ChangeElementsStylePropertyCommand<TableCell, TProperty, ChangeTableCellStylePropertyCommandContext<TProperty>>
	{
		public ChangeTableCellStylePropertyCommand(IStylePropertyDefinition propertyDefinition, Func<TableCell, TProperty> getter, Action<TableCell, TProperty> setter)
			: base(propertyDefinition, getter, setter)
		{
		}
	}
}

namespace Telerik.WinForms.Documents.Commands.Styles.Documents
{
	internal class ChangeDocumentStylePropertyCommandContext<TProperty> : ChangeElementsStylePropertyCommandContext<RadDocument, TProperty>
	{
		public ChangeDocumentStylePropertyCommandContext(RadDocument document, TProperty newValue)
			: this(document, newValue, null)
		{
		}

		public ChangeDocumentStylePropertyCommandContext(RadDocument document, TProperty newValue, IEnumerable<RadDocument> elements)
			: base(document, newValue, elements)
		{
		}

		protected override IEnumerable<RadDocument> GetDefaultElements()
		{
			// The context's own document is the only element. Its index path is empty because it
			// has no parent.
			return new RadDocument[] { this.Document };
		}
	}

	internal class ChangeDocumentStylePropertyCommand<TProperty> : ChangeElementsStylePropertyCommand<RadDocument, TProperty, ChangeDocumentStylePropertyCommandContext<TProperty>>
	{
		public ChangeDocumentStylePropertyCommand(IStylePropertyDefinition propertyDefinition, Func<RadDocument, TProperty> getter, Action<RadDocument, TProperty> setter)
			: base(propertyDefinition, getter, setter)
		{
		}
	}
}
