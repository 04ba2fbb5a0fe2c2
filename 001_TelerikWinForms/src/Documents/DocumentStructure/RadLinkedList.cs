using System.Collections;
using System.Collections.Generic;

namespace Telerik.WinForms.Documents.DocumentStructure
{
    /// <summary>
    /// A doubly linked list whose nodes can be moved between lists in ranges (the document's layout
    /// box chain, the points of selection outlines).
    /// </summary>
    public class RadLinkedList<T> : IEnumerable<T>
    {
        public RadLinkedList()
        {
        }

        /// <summary>A list over the existing chain from first to last.</summary>
        public RadLinkedList(RadLinkedListNode<T> first, RadLinkedListNode<T> last)
        {
            this.First = first;
            this.Last = last;
        }

        public RadLinkedListNode<T> First { get; private set; }
        public RadLinkedListNode<T> Last { get; private set; }

        public RadLinkedListNode<T> AddLast(T value)
        {
            RadLinkedListNode<T> node = new RadLinkedListNode<T>(value);
            this.AddLast(node);
            return node;
        }

        public void AddLast(RadLinkedListNode<T> node)
        {
            this.AddRangeAfter(this.Last, node, node);
        }

        public void AddAfter(RadLinkedListNode<T> node, RadLinkedListNode<T> newNode)
        {
            this.AddRangeAfter(node, newNode, newNode);
        }

        public void AddBefore(RadLinkedListNode<T> node, RadLinkedListNode<T> newNode)
        {
            this.AddRangeBefore(node, newNode, newNode);
        }

        /// <summary>Links the chain from first to last after the node (at the start when the node is null).</summary>
        public void AddRangeAfter(RadLinkedListNode<T> node, RadLinkedListNode<T> first, RadLinkedListNode<T> last)
        {
            RadLinkedListNode<T> next = node != null ? node.Next : this.First;
            first.Previous = node;
            last.Next = next;
            if (node != null)
            {
                node.Next = first;
            }
            else
            {
                this.First = first;
            }

            if (next != null)
            {
                next.Previous = last;
            }
            else
            {
                this.Last = last;
            }
        }

        /// <summary>Links the chain from first to last before the node.</summary>
        public void AddRangeBefore(RadLinkedListNode<T> node, RadLinkedListNode<T> first, RadLinkedListNode<T> last)
        {
            this.AddRangeAfter(node.Previous, first, last);
        }

        public void Remove(RadLinkedListNode<T> node)
        {
            this.RemoveRange(node, node);
            node.Invalidate();
        }

        /// <summary>Unlinks the chain from first to last (their own links inside the chain stay).</summary>
        public void RemoveRange(RadLinkedListNode<T> first, RadLinkedListNode<T> last)
        {
            RadLinkedListNode<T> previous = first.Previous;
            RadLinkedListNode<T> next = last.Next;
            if (previous != null)
            {
                previous.Next = next;
            }
            else
            {
                this.First = next;
            }

            if (next != null)
            {
                next.Previous = previous;
            }
            else
            {
                this.Last = previous;
            }

            first.Previous = null;
            last.Next = null;
        }

        /// <summary>Moves the nodes of another list from its first node up to (not including) the given node to the start of this list.</summary>
        public void MoveNodes(RadLinkedList<T> source, RadLinkedListNode<T> from, RadLinkedListNode<T> before)
        {
            if (from == before)
            {
                return;
            }

            RadLinkedListNode<T> last = before != null ? before.Previous : source.Last;
            source.RemoveRange(from, last);
            this.AddRangeAfter(null, from, last);
        }

        public IEnumerator<T> GetEnumerator()
        {
            for (RadLinkedListNode<T> node = this.First; node != null; node = node.Next)
            {
                yield return node.Value;
                if (node == this.Last)
                {
                    yield break;
                }
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return this.GetEnumerator();
        }
    }

    /// <summary>The children of a layout element: a collection kept in the document's box chain.</summary>
    public interface ILinkedListCollection<T> : ICollection<T>
    {
    }
}
