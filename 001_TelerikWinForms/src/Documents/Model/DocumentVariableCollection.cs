using System.Collections;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// The named variables of a document (DOCVARIABLE fields read them).
    /// </summary>
    public class DocumentVariableCollection : IEnumerable<KeyValuePair<string, object>>
    {
        private readonly Dictionary<string, object> variables = new Dictionary<string, object>();

        public DocumentVariableCollection(RadDocument document)
        {
            this.Document = document;
        }

        public DocumentVariableCollection(RadDocument document, DocumentVariableCollection other)
            : this(document)
        {
            if (other != null)
            {
                foreach (KeyValuePair<string, object> pair in other)
                {
                    this.variables[pair.Key] = pair.Value;
                }
            }
        }

        public RadDocument Document { get; private set; }

        public int Count
        {
            get { return this.variables.Count; }
        }

        public object this[string name]
        {
            get
            {
                object value;
                return this.variables.TryGetValue(name, out value) ? value : null;
            }
            set
            {
                this.variables[name] = value;
            }
        }

        public bool Contains(string name)
        {
            return this.variables.ContainsKey(name);
        }

        public bool Remove(string name)
        {
            return this.variables.Remove(name);
        }

        public void Clear()
        {
            this.variables.Clear();
        }

        public IEnumerator<KeyValuePair<string, object>> GetEnumerator()
        {
            return this.variables.GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
    }
}
