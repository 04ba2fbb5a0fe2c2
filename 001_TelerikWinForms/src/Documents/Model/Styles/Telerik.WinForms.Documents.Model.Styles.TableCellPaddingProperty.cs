/*
 * Supplies a table cell's padding from its parent table's CellPadding when the cell defines none,
 * and keeps that inherited value current. The constructor binds to the owning cell and its table.
 * The cell's row-or-table events detach from the old table and reattach to the new one, and a
 * CellPadding change on the table triggers a re-check with the parent as the value source.
 */
using System;
using Telerik.WinForms.Documents.Layout;

namespace Telerik.WinForms.Documents.Model.Styles
{
	class TableCellPaddingProperty : StyleProperty<Padding?, TableCellProperties>
	{
		TableCell cell;
		Table parentTable;

		public TableCellPaddingProperty(TableCellProperties propertyContainer, StylePropertyDefinition<Padding?, TableCellProperties> propertyDefinition)
			: base(propertyContainer, propertyDefinition)
		{
			// Without an owner element no cell or table is tracked, so the parent value stays
			// null.
			if (this.PropertyContainer.OwnerDocumentElement != null)
			{
				this.cell = (TableCell)this.PropertyContainer.OwnerDocumentElement;

				this.parentTable = this.GetParentTable();
				this.AttachToParentTableEvents();

				this.cell.RowOrTableChanging += Cell_RowOrTableChanging;
				this.cell.RowOrTableChanged += Cell_RowOrTableChanged;
			}
		}

		void AttachToParentTableEvents()
		{
			if (this.parentTable != null)
			{
				this.parentTable.PropertyValueChanged += this.parentTable_PropertyValueChanged;
			}
		}

		Table GetParentTable()
		{
			if (this.cell.Row != null)
			{
				return this.cell.Row.Table;
			}

			return null;
		}

		void Cell_RowOrTableChanging(object sender, EventArgs e)
		{
			if (this.parentTable != null)
			{
				// Unsubscribing before the move stops the old table from triggering re-checks for
				// a cell it no longer holds.
				this.parentTable.PropertyValueChanged -= parentTable_PropertyValueChanged;
			}
		}

		void Cell_RowOrTableChanged(object sender, EventArgs e)
		{
			this.parentTable = this.GetParentTable();
			this.AttachToParentTableEvents();
			this.CheckForValueChange(RadValueSource.Parent);
		}

		void parentTable_PropertyValueChanged(object sender, StylePropertyChangeEventArgs args)
		{
			if (args.PropertyDefinition == Table.CellPaddingProperty)
			{
				this.CheckForValueChange(RadValueSource.Parent);
			}
		}

		protected override Padding? GetLocalParentValueOverride()
		{
			if (this.parentTable != null)
			{
				return this.parentTable.CellPadding;
			}

			return null;
		}
	}
}
