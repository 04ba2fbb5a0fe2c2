/*
 * Holds a set of DocumentElementStates flags in one enum value and lets callers test, set or clear
 * them by key. The indexer treats a key with several bits as a group: reading it is true only when
 * all of its bits are set, setting it ORs them in, and clearing it masks them out. Equality,
 * inequality and the hash all follow the stored value, so two vectors holding the same flags
 * compare equal.
 */
using Telerik.WinForms.Documents.Model;

namespace Telerik.WinForms.Documents.Layout
{
    public class DocumentElementStateBitVector
    {
        private DocumentElementStates data;

        /// <summary>
        /// Starts with the same flags as the source vector; later changes to either vector do not
        /// affect the other.
        /// </summary>
        public DocumentElementStateBitVector(DocumentElementStateBitVector source)
        {
            this.data = source.data;
        }
        
        public DocumentElementStateBitVector()
        {
            this.data = (DocumentElementStates)0;
        }

        public bool this[DocumentElementStates key]
        {
            get
            {
                return (data & key) == key;
            }
            set
            {
                if (value)
                {
                    this.data = this.data | key;
                }
                else
                {
                    // Clears only the key's bits by ANDing with the key's complement, so the other
                    // flags stay as they were.
                    this.data = (DocumentElementStates)((int)this.data & (~(int)key));
                }
            }
        }

        public DocumentElementStates Data
        {
            get
            {
                return this.data;
            }
        }

        /// <summary>
        /// Clears every flag, the same state the parameterless constructor gives.
        /// </summary>
        public void Reset()
        {
            this.data = (DocumentElementStates)0;
        }

        public override bool Equals(object obj)
        {
            return (obj is DocumentElementStateBitVector && ((DocumentElementStateBitVector)obj) == this);
        }

        public override int GetHashCode()
        {
            return this.data.GetHashCode();
        }

        public static bool operator ==(DocumentElementStateBitVector vector1, DocumentElementStateBitVector vector2)
        {
            return vector1.data == vector2.data;
        }

        public static bool operator !=(DocumentElementStateBitVector vector1, DocumentElementStateBitVector vector2)
        {
            return vector1.data != vector2.data;
        }
    }
}
