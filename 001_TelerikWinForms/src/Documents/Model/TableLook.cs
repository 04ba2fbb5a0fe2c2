using System;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents the set of options indicating what stylistic effects are applied.
    /// </summary>
    public class TableLook
    {
        /// <summary>
        /// Defaults: first row, first column and row banding on; last row, last column and column
        /// banding off. Equals and GetHashCode depend only on these six flags.
        /// </summary>
        bool applyFirstRow = true;
        bool applyLastRow = false;
        bool applyFirstColumn = true;
        bool applyLastColumn = false;
        bool applyRowBanding = true;
        bool applyColumnBanding = false;

        /// <summary>
        /// Initializes a new instance of the <see cref="TableLook"/> class.
        /// </summary>
        public TableLook() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableLook"/> class.
        /// </summary>
        [EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never), Browsable(false)]
        [Obsolete("Use the default constructor instead.")]
        public TableLook(Table ownerTable) : this() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableLook"/> class.
        /// </summary>
        public TableLook(TableLook originalTableLook)
        {
            // Copies through the property setters, but no handler can be attached to
            // TableLookChanged yet inside a constructor, so nothing is raised here.
            this.CopyPropertiesFrom(originalTableLook);
        }

        /// <summary>
        /// Gets or sets a value indicating whether the conditional formatting in the first row should be applied.
        /// </summary>
        [XamlSerializable(true)]
        public bool ApplyFirstRow
        {
            get
            {
                return this.applyFirstRow;
            }
            set
            {
                // Assigning the current value raises nothing; only a real change raises
                // TableLookChanged, and the other five setters follow the same rule.
                if (value != this.applyFirstRow)
                {
                    this.applyFirstRow = value;
                    this.OnTableLookChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the conditional formatting in the last row should be applied.
        /// </summary>
        [XamlSerializable(false)]
        public bool ApplyLastRow
        {
            get
            {
                return this.applyLastRow;
            }
            set
            {
                if (value != this.applyLastRow)
                {
                    this.applyLastRow = value;
                    this.OnTableLookChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the conditional formatting in the first column should be applied.
        /// </summary>
        [XamlSerializable(true)]
        public bool ApplyFirstColumn
        {
            get
            {
                return this.applyFirstColumn;
            }
            set
            {
                if (value != this.applyFirstColumn)
                {
                    this.applyFirstColumn = value;
                    this.OnTableLookChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the conditional formatting in the last column should be applied.
        /// </summary>
        [XamlSerializable(false)]
        public bool ApplyLastColumn
        {
            get
            {
                return this.applyLastColumn;
            }
            set
            {
                if (value != this.applyLastColumn)
                {
                    this.applyLastColumn = value;
                    this.OnTableLookChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the row banding shading should be applied.
        /// </summary>
        [XamlSerializable(true)]
        public bool ApplyRowBanding
        {
            get
            {
                return this.applyRowBanding;
            }
            set
            {
                if (value != this.applyRowBanding)
                {
                    this.applyRowBanding = value;
                    this.OnTableLookChanged();
                }
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether the column banding shading should be applied.
        /// </summary>
        [XamlSerializable(false)]
        public bool ApplyColumnBanding
        {
            get
            {
                return this.applyColumnBanding;
            }
            set
            {
                if (value != this.applyColumnBanding)
                {
                    this.applyColumnBanding = value;
                    this.OnTableLookChanged();
                }
            }
        }

        #region Events

        /// <summary>
        /// Occurs when one of the properties is changed.
        /// </summary>
        public event EventHandler TableLookChanged;

        void OnTableLookChanged()
        {
            // With no subscribers the event field is null and nothing is raised.
            if (this.TableLookChanged != null)
            {
                this.TableLookChanged(this, EventArgs.Empty);
            }
        }

        #endregion

        /// <summary>
        /// Each flag goes through its setter, so one copy raises TableLookChanged once for every
        /// flag that differs, up to six times.
        /// </summary>
        internal void CopyPropertiesFrom(TableLook source)
        {
            this.ApplyFirstRow = source.ApplyFirstRow;
            this.ApplyLastRow = source.ApplyLastRow;
            this.ApplyFirstColumn = source.ApplyFirstColumn;
            this.ApplyLastColumn = source.ApplyLastColumn;
            this.ApplyRowBanding = source.ApplyRowBanding;
            this.ApplyColumnBanding = source.ApplyColumnBanding;
        }

        /// <summary>
        /// Determines whether the specified <see cref="System.Object" /> is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="System.Object" /> to compare with this instance.</param>
        /// <returns>
        /// 	<c>true</c> if the specified <see cref="System.Object" /> is equal to this instance; otherwise, <c>false</c>.
        /// </returns>
        public override bool Equals(object obj)
        {
            if (obj == null)
            {
                return false;
            }

            TableLook other = obj as TableLook;
            if (other == null)
            {
                return false;
            }

            // Compares all six flags; a new flag must also be added here, in GetHashCode and in
            // CopyPropertiesFrom.
            return
                this.ApplyColumnBanding == other.ApplyColumnBanding
                && this.ApplyFirstColumn == other.ApplyFirstColumn
                && this.ApplyFirstRow == other.ApplyFirstRow
                && this.ApplyLastColumn == other.ApplyLastColumn
                && this.ApplyLastRow == other.ApplyLastRow
                && this.ApplyRowBanding == other.ApplyRowBanding;
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>
        /// A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table.
        /// </returns>
        public override int GetHashCode()
        {
            // Packs the six flags into bits 0 to 5, so looks hash alike exactly when they are
            // equal. The default look sets first column, first row and row banding: 2 + 4 + 32 =
            // 38.
            return Convert.ToInt32(this.ApplyColumnBanding) |
                Convert.ToInt32(this.ApplyFirstColumn) << 1 |
                Convert.ToInt32(this.ApplyFirstRow) << 2 |
                Convert.ToInt32(this.ApplyLastColumn) << 3 |
                Convert.ToInt32(this.ApplyLastRow) << 4 |
                Convert.ToInt32(this.ApplyRowBanding) << 5;
        }

    }
}
