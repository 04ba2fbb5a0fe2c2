/*
 * Holds a list ID, its style ID and a new-list-on-insert flag for serialization. Equality and
 * hashing use all three values, so records with the same values compare and hash alike.
 */
namespace Telerik.WinForms.Documents.Model
{
    /// <exclude/>
    public class ListSerializationData
    {
        [XamlSerializable]
        public int ID
        {
            get;
            set;
        }

        [XamlSerializable]
        public int StyleID
        {
            get;
            set;
        }

        /// <summary>
        /// Marked XamlSerializable(false), unlike the two IDs, but it still counts in Equals and
        /// GetHashCode.
        /// </summary>
        [XamlSerializable(false)]
        public bool NewListOnInsert
        {
            get;
            set;
        }

        /// <summary>
        /// Leaves both IDs at 0 and the flag false until the properties are set.
        /// </summary>
        public ListSerializationData()
        {
        }

        public ListSerializationData(int listID, int listStyleID, bool newListOnInsert)
        {
            this.ID = listID;
            this.StyleID = listStyleID;
            this.NewListOnInsert = newListOnInsert;
        }

        public override bool Equals(object obj)
        {
            ListSerializationData other = obj as ListSerializationData;

            if (other == null)
            {
                return false;
            }

            if (this.ID != other.ID || this.StyleID != other.StyleID || this.NewListOnInsert != other.NewListOnInsert)
            {
                return false;
            }

            return true;
        }

        public override int GetHashCode()
        {
            return TelerikHelper.GetCombinedHashCode(this.ID, this.StyleID, this.NewListOnInsert);
        }
    }
}
