/*
 * Keeps a table grid's rows in a private list, passing add, remove, clear, lookup, copy and
 * enumeration straight to that list, and adds an index accessor and a ToString that lists heights.
 * Duplicate rows are accepted because the list accepts them, and the collection always reports
 * itself writable.
 */
using System.Collections.Generic;
using System.Collections;
using System.Text;

namespace Telerik.WinForms.Documents.Model
{
    public class TableGridRowCollection : ICollection<TableGridRow>
    {
        #region Fields

        List<TableGridRow> innerList;

        #endregion

        #region Constructors

        public TableGridRowCollection()
            : base()
        {
            this.innerList = new List<TableGridRow>();
        }

        #endregion

        #region ICollection Members

        public bool IsReadOnly
        {
            get { return false; }
        }

        public int Count
        {
            get { return innerList.Count; }
        }

        public void Add(TableGridRow item)
        {
            this.innerList.Add(item);
        }

        public bool Remove(TableGridRow item)
        {
            return this.innerList.Remove(item);
        }

        public void Clear()
        {
            this.innerList.Clear();
        }

        #endregion

        #region IEnumerable<TableGridRow> Members

        public IEnumerator<TableGridRow> GetEnumerator()
        {
            return this.innerList.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        /// <summary>
        /// Non-generic enumeration reuses the generic list enumerator.
        /// </summary>
        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }

        #endregion

        #region Public Methods

        public bool Contains(TableGridRow item)
        {
            return this.innerList.Contains(item);
        }

        public void CopyTo(TableGridRow[] array, int arrayIndex)
        {
            this.innerList.CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Reads and replaces by position; an index outside 0 to Count-1 throws
        /// ArgumentOutOfRangeException from the list.
        /// </summary>
        public TableGridRow this[int index]
        {
            get
            {
                return this.innerList[index];
            }
            set
            {
                this.innerList[index] = value;
            }
        }

        #endregion

        #region Object Overrides

        /// <summary>
        /// Writes one row height per line in list order, formatted with the current culture; an
        /// empty collection gives an empty string.
        /// </summary>
        public override string ToString()
        {
            StringBuilder stringBuilder = new StringBuilder();
            foreach (TableGridRow row in this.innerList)
            {
                stringBuilder.AppendLine(row.Height.ToString());
            }
            return stringBuilder.ToString();
        }

        #endregion
    }
}
