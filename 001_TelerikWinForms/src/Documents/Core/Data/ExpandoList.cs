using System.Collections;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Core.Data
{
    /// <summary>
    /// A list that grows when an index past its end is set (the gap is filled with default
    /// values); reading past the end gives the default value.
    /// </summary>
    public class ExpandoList<T> : IEnumerable<T>
    {
        private readonly List<T> items = new List<T>();

        public int Count
        {
            get { return this.items.Count; }
        }

        public T this[int index]
        {
            get
            {
                return index >= 0 && index < this.items.Count ? this.items[index] : default(T);
            }
            set
            {
                while (this.items.Count <= index)
                {
                    this.items.Add(default(T));
                }

                this.items[index] = value;
            }
        }

        public void Add(T item)
        {
            this.items.Add(item);
        }

        public IEnumerator<T> GetEnumerator()
        {
            return this.items.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
    }
}
