/*
 * Models a table row that keeps its cells in its own document elements through a typed cell
 * collection and keeps its height in a TableRowProperties object. Any change the cell collection
 * reports is forwarded to the parent table as a structure change, and every cell is notified
 * before and after the row's parent changes. Revision info sets the deleted, inserted and
 * has-revisions flags, and replacing it invalidates the document's revision cache. Two internal
 * helpers insert a cell either by position among the cells or by grid column, summing column
 * spans.
 */
using System;
using System.Windows.Markup;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents a table row. A <see cref="TableRow"/> contains collection of <see cref="TableCell"/>,
    /// and properties like <see cref="Height"/>. A <see cref="TableRow"/> objects made by the user are
    /// a direct child of a <see cref="Table"/>,  and can be accessed envoking the <see cref="Table.Rows"/> property.
    /// </summary>
    [ContentProperty("Cells")]
    public class TableRow : Block
    {
        #region Private fields

        /// <summary>
        /// Created by the constructor with this row as owner and never replaced; Height and
        /// Properties both go through it.
        /// </summary>
        readonly TableRowProperties properties;

        /// <summary>
        /// Null means the row carries no revision, which makes IsDeleted, IsInserted and
        /// HasRevisions all false.
        /// </summary>
        DocumentElementRevisionInfo elementRevisionInfo;

        #endregion

        #region Properties

        /// <summary>
        /// Stores its cells in this row's DocumentElements collection.
        /// </summary>
        public TableCellCollection Cells { get; private set; }

        /// <summary>
        /// Casts Parent, so it is null for a row without a parent and throws InvalidCastException
        /// if the parent is not a Table.
        /// </summary>
        public Table Table
        {
            get
            {
                return (Table)this.Parent;
            }
        }

        public int GridRowIndex
        {
            get;
            internal set;
        }

        /// <summary>
        /// Compares references with the table's first row; a row outside a table is neither first
        /// nor last.
        /// </summary>
        public bool IsFirst
        {
            get
            {
                if (this.Table == null)
                {
                    return false;
                }

                return object.ReferenceEquals(this.Table.Rows.First, this);
            }
        }

        public bool IsLast
        {
            get
            {
                if (this.Table == null)
                {
                    return false;
                }
                return object.ReferenceEquals(this.Table.Rows.Last, this);
            }
        }

        /// <summary>
        /// Assigning the same reference returns early with no invalidation; a new value invalidates
        /// the root document's revisions cache only when the row belongs to a document.
        /// </summary>
        [XamlCompositePropertySerializable]
        public DocumentElementRevisionInfo ElementRevisionInfo
        {
            get
            {
                return this.elementRevisionInfo;
            }
            set
            {
                if (object.ReferenceEquals(this.elementRevisionInfo, value))
                {
                    return;
                }

                this.elementRevisionInfo = value;

                RadDocument document = this.GetRootDocument();
                if (document != null)
                {
                    document.InvalidateRevisionsCache();
                }
            }
        }

        public bool IsDeleted
        {
            get
            {
                if (this.ElementRevisionInfo != null)
                {
                    return this.ElementRevisionInfo.IsDeleted;
                }

                return false;
            }
        }

        public bool IsInserted
        {
            get
            {
                if (this.ElementRevisionInfo != null)
                {
                    return this.ElementRevisionInfo.IsInserted;
                }

                return false;
            }
        }

        /// <summary>
        /// True when either flag is set on the revision info.
        /// </summary>
        public bool HasRevisions
        {
            get
            {
                if (this.ElementRevisionInfo != null)
                {
                    return this.ElementRevisionInfo.IsDeleted || this.ElementRevisionInfo.IsInserted;
                }

                return false;
            }
        }

        /// <summary>
        /// Gets or sets height for the table row. Represented in double points.
        /// </summary>
        [XamlSerializable]
        public double Height
        {
            get
            {
                return this.properties.Height;
            }
            set
            {
                this.properties.Height = value;
            }
        }

        internal override DocumentElementPropertiesBase Properties
        {
            get { return properties; }
        }

        #endregion

        /// <summary>
        /// Subscribing here sends every cell change that raises CollectionChanged on to the parent
        /// table.
        /// </summary>
        public TableRow()
        {
            this.properties = new TableRowProperties(this);
            this.Cells = new TableCellCollection(DocumentElements);
            this.Cells.CollectionChanged += new EventHandler(Cells_CollectionChanged);
        }

        /// <summary>
        /// Style definition for Height with a default of 0, read through the properties object's
        /// heightProperty; changes require new measure and arrange passes.
        /// </summary>
        public static readonly StylePropertyDefinition<double?, TableRowProperties> HeightProperty = new StylePropertyDefinition<double?, TableRowProperties>(
            "Height",
            StylePropertyOptions.AffectsMeasure | StylePropertyOptions.AffectsArrange,
            p => p.heightProperty,
            0d);

        /// <summary>
        /// Layout for the row is built by a TableRowLayoutBox given this row and the structure
        /// collection.
        /// </summary>
        public override LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection)
        {
            return new TableRowLayoutBox(this, documentCollection);
        }

        protected override DocumentElement CreateNewElementInstance()
        {
            return new TableRow();
        }

        /// <summary>
        /// Copies style properties and gives this row a deep copy of the source's revision info, so
        /// the two rows do not share one instance; a source with no revision info leaves this row's
        /// value unchanged.
        /// </summary>
        protected override void CopyPropertiesFromOverride(DocumentElement fromElement)
        {
            TableRow fromRow = (TableRow)fromElement;
            this.Properties.CopyPropertiesFrom(fromElement.Properties);
            if (fromRow.ElementRevisionInfo != null)
            {
                this.ElementRevisionInfo = fromRow.ElementRevisionInfo.CreateDeepCopy();
            }
        }

        /// <summary>
        /// Adds the new cell at specified index considering <paramref name="index"/> as visual index (separate columns and separate cells).
        /// </summary>
        internal TableCell AddCellAtIndex(int index, TableCell cellToAdd)
        {
            // Index may equal Count, meaning after the last cell; with three cells, 0 to 3 are
            // accepted.
            if (index < 0 || index > this.Cells.Count)
            {
                throw new System.ArgumentException("Row index out of bounds.");
            }

            // Index 0 goes in front of the first cell, or is a plain Add when the row has no
            // cells.
            if (index == 0)
            {
                if (this.Cells.First == null)
                {
                    this.Cells.Add(cellToAdd);
                }
                else
                {
                    this.Cells.AddBefore(this.Cells.First, cellToAdd);
                }

                return cellToAdd;
            }

            // The walk leaves cellBefore at the cell in position index-1: with cells A, B, C and
            // index 2 it keeps A, then B, then stops on C, so the new cell lands between B and C;
            // index equal to Count ends at the last cell.
            TableCell cellBefore = this.Cells.First;
            int visualIndex = 0;
            foreach (TableCell cell in this.Cells)
            {
                visualIndex++;
                if (visualIndex > index)
                {
                    break;
                }

                cellBefore = cell;
            }

            this.Cells.AddAfter(cellBefore, cellToAdd);

            return cellToAdd;
        }

        /// <summary>
        /// Adds new cell in the row at specific position based on its merged state in perspective 
        /// to keep the cell structure in the grid.
        /// </summary>
        /// <param name="columnIndex">0 <= columnIndex < Table.Grid.Columns.Count</param>
        /// <param name="cellToAdd">The cell to be added.</param>
        internal TableCell AddCellAtColumnIndex(int columnIndex, TableCell cellToAdd)
        {
            // The bound comes from the grid of the row's table, so the row must belong to a table.
            if (columnIndex < 0 || columnIndex >= this.Table.Grid.Columns.Count)
            {
                throw new ArgumentException("Column index out of bounds");
            }

            // A column at or before the first cell's grid column goes in front of it; for any
            // non-zero column this reads Cells.First, so the row must then hold at least one cell.
            if (columnIndex == 0 || columnIndex <= this.Cells.First.GridColumnIndex)
            {
                this.Cells.AddBefore(this.Cells.First, cellToAdd);
                return cellToAdd;
            }

            // Running sums of ColumnSpan give each cell's end column, and cellBefore becomes the
            // last cell ending at or before columnIndex: with spans 2, 1, 1 and column 3, sums 2
            // and 3 keep A then B, sum 4 stops, so the new cell goes after B.
            TableCell cellBefore = this.Cells.First;
            int gridColumnIndex = 0;

            foreach (TableCell cell in this.Cells)
            {
                gridColumnIndex += cell.ColumnSpan;
                if (gridColumnIndex > columnIndex)
                {
                    break;
                }

                cellBefore = cell;
            }

            this.Cells.AddAfter(cellBefore, cellToAdd);

            return cellToAdd;
        }

        /// <summary>
        /// Forwards cell changes to the parent, which must be a Table for the cast; a row without a
        /// parent ignores them.
        /// </summary>
        void Cells_CollectionChanged(object sender, EventArgs e)
        {
            if (this.Parent != null)
            {
                ((Table)this.Parent).OnTableStructureChanged();
            }
        }

        #region Table related

        /// <summary>
        /// Every cell is told before the row's parent changes, and OnParentChanged tells each again
        /// afterwards.
        /// </summary>
        protected override void OnParentChanging()
        {
            foreach (TableCell cell in this.Cells)
            {
                cell.OnTableChanging();
            }
        }

        protected override void OnParentChanged()
        {
            foreach (TableCell cell in this.Cells)
            {
                cell.OnTableChanged();
            }
        }

        #endregion
    }
}
