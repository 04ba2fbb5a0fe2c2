namespace Telerik.WinForms.Documents.DocumentStructure
{
    /// <summary>
    /// Represents a node in a LinkedList<(Of <(T>)>).
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class RadLinkedListNode<T>
    {
        #region Properties

        /// <summary>
        /// Gets the previous node in the System.Collections.Generic.LinkedList<(Of <(T>)>).
        /// </summary>
        /// <value>The previous.</value>
        public RadLinkedListNode<T> Previous
        {
            // Only code in this assembly can set the links, so outside callers cannot break the
            // chain.
            get;
            internal set;
        }

        /// <summary>
        /// Gets the next node in the System.Collections.Generic.LinkedList<(Of <(T>)>).
        /// </summary>
        /// <value>The next.</value>
        public RadLinkedListNode<T> Next
        {
            get;
            internal set;
        }

        /// <summary>
        /// Gets the value contained in the node.
        /// </summary>
        /// <value>The value.</value>
        public T Value
        {
            // The value has a public setter, so it can change without the node being unlinked.
            get;
            set;
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the RadLinkedListNode<(Of <(T>)>)
        /// class, containing the specified value.
        /// </summary>
        /// <param name="value">The value to contain in the RadLinkedListNode<(Of <(T>)>).</param>
        public RadLinkedListNode(T value)
        {
            // A new node starts with no neighbours until a list links it.
            this.Value = value;
        }

        #endregion

        #region Methods

        /// <summary>
        /// Clears both links so a removed node cannot lead a walker back into the list.
        /// </summary>
        internal void Invalidate()
        {
            this.Next = null;
            this.Previous = null;
        }

        #endregion
    }
}
