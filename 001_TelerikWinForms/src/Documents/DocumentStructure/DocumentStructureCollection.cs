/*
 * Defines the node types that carry layout boxes in a linked list of document structure, plus a
 * stack of layout boxes. A box's start and end are represented by a BoxStartNode and a BoxEndNode
 * that point at each other through End and Start. Neither constructor sets these links, so whoever
 * creates the pair must assign both sides. BoxParentsStack wraps a Stack<LayoutBox> and exposes
 * only push, pop, peek, an emptiness check and enumeration.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.DocumentStructure
{
    /// <summary>
    /// Node class to be used in a <see cref="RadLinkedList"/>: <see cref="BoxNode"/>
    /// </summary>
    public class BoxNode : RadLinkedListNode<LayoutBox>
    {
        /// <summary>
        /// Reports the runtime type of the wrapped box, so a subclass such as a span box yields its
        /// own type rather than LayoutBox.
        /// </summary>
        public Type BoxType
        {
            get
            {
                return this.Value.GetType();
            }
        }

        public BoxNode(LayoutBox box)
            : base(box)
        {
        }
    }

    /// <summary>
    /// <see cref="BoxEndNode"/> holds the reference to a <see cref="BoxStartNode"/>
    /// </summary>
    public class BoxEndNode : BoxNode
    {
        public BoxStartNode Start
        {
            get;
            set;
        }

        public BoxEndNode(LayoutBox box)
            : base(box)
        {
        }
    }

    /// <summary>
    /// Stack of <see cref="LayoutBox"/>: <see cref="BoxParentsStack"/>
    /// </summary>
    public class BoxParentsStack
    {
        private Stack<LayoutBox> stack;

        public bool IsEmpty
        {
            get
            {
                return this.stack.Count == 0;
            }
        }

        public BoxParentsStack()
        {
            this.stack = new Stack<LayoutBox>();
        }

        /// <summary>
        /// Peek and Pop pass straight to Stack&lt;T&gt;, which throws InvalidOperationException
        /// when it is empty, so check IsEmpty first.
        /// </summary>
        public LayoutBox Peek()
        {
            return this.stack.Peek();
        }

        public LayoutBox Pop()
        {
            return this.stack.Pop();
        }

        public void Push(LayoutBox item)
        {
            this.stack.Push(item);
        }

        /// <summary>
        /// Returns the struct enumerator so foreach works on this type directly; items come out
        /// most recently pushed first.
        /// </summary>
        public Stack<LayoutBox>.Enumerator GetEnumerator()
        {
            return this.stack.GetEnumerator();
        }

        [Conditional("DEBUG")]
        private void VerifyStackData()
        {
            // ToArray lists the top of the stack first, and the swap loop reverses it so the
            // summary reads from the bottom of the stack to the top.
            LayoutBox[] stackBoxes = this.stack.ToArray();

            for (int i = 0; i < stackBoxes.Length / 2; i++)
            {
                TelerikUtils.Swap<LayoutBox>(ref stackBoxes[i], ref stackBoxes[stackBoxes.Length - i - 1]);
            }

            string summary = "{{ ";
            for (int i = 0; i < stackBoxes.Length; i++)
                summary += "[" + stackBoxes[i].GetType().Name + ", " + stackBoxes[i].GetHashCode() + "] ";
            summary += "}}";
        }
    }

    /// <summary>
    /// <see cref="BoxStartNode"/> holds the reference to a <see cref="BoxEndNode"/>
    /// </summary>
    public class BoxStartNode : BoxNode
    {
        public BoxEndNode End
        {
            get;
            set;
        }

        public BoxStartNode(LayoutBox box)
            : base(box)
        {
        }
    }
}
