/*
 * Keeps a tree of layout boxes as one flat doubly linked list: each container box is a
 * BoxStartNode and a matching BoxEndNode with its children between them, and each leaf box is a
 * single BoxNode. The add, remove, merge and split methods splice nodes in and out of this list.
 * They then fix the box's Node, parent, DocumentCollection, flow links and the owning document
 * element's FirstLayoutBox. The static helpers work out siblings, parents and children purely from
 * node positions, and some searches follow FlowOrderedLayoutBox links across containers. Merging
 * joins adjacent containers, including table row slices in paged mode, by re-pairing start and end
 * nodes, and splitting reverses this.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Telerik.WinForms.Documents.Layout;
using System.Reflection;
using Telerik.WinForms.Documents.Model;
using System.Collections;

namespace Telerik.WinForms.Documents.DocumentStructure
{
    public partial class DocumentStructureCollection
    {
        /// <summary>
        /// The flat node list holding the whole tree; the root's start or leaf node is its First
        /// node, which is what GetRootBox reads.
        /// </summary>
        private RadLinkedList<LayoutBox> boxCollection;
        /// <summary>
        /// Created lazily by GetEmptyChildrenCollection and then reused for the lifetime of this
        /// collection.
        /// </summary>
        private LeafLayoutBoxEmptyLayoutElementCollection leafLayoutBoxEmptyChildrenCollection;

        /// <summary>
        /// Set once in the constructor to a fresh stack; only this class can replace it.
        /// </summary>
        public BoxParentsStack EnumerationStack { get; private set; }

        /// <summary>
        /// Lets a LayoutElement be passed directly; the cast means an element that is not a
        /// LayoutBox throws InvalidCastException.
        /// </summary>
        public DocumentStructureCollection(LayoutElement layoutElement)
            : this((LayoutBox)layoutElement)
        {
        }

        public DocumentStructureCollection(LayoutBox rootBox)
        {
            EnumerationStack = new BoxParentsStack();
            InitializeCollection(rootBox);
        }

        /// <summary>
        /// Links a start and end node both ways and copies the start's box onto the end node, so
        /// both nodes report the same Value. Merge and split call it to re-pair nodes that belonged
        /// to different boxes, which is how an end node changes owner.
        /// </summary>
        private static void PairStartEndNodes(BoxStartNode startNode, BoxEndNode endNode)
        {
            startNode.End = endNode;
            endNode.Start = startNode;
            endNode.Value = startNode.Value;
        }

        /// <summary>
        /// A container root that already has nodes reuses its existing start and end nodes as the
        /// list's ends. A container without nodes gets a new empty pair, so the list holds exactly
        /// two nodes. A leaf root gets a one-node list.
        /// </summary>
        private void InitializeCollection(LayoutBox rootBox)
        {
            BoxStartNode started;
            BoxEndNode ended;

            if (rootBox.IsContainerBox)
            {
                BoxStartNode startNode;
                if (rootBox.Node != null)
                {
                    startNode = (BoxStartNode)rootBox.Node;

                    BoxEndNode endNode;
                    endNode = startNode.End;

                    // The list is built over the range from the existing start node to its End, so
                    // children already between them stay in place.
                    boxCollection = new RadLinkedList<LayoutBox>(startNode, endNode);
                }
                else
                {
                    started = new BoxStartNode(rootBox);
                    ended = new BoxEndNode(rootBox);
                    rootBox.Node = started;
                    PairStartEndNodes(started, ended);

                    boxCollection = new RadLinkedList<LayoutBox>();
                    boxCollection.AddLast(started);
                    boxCollection.AddLast(ended);
                }
            }
            else
            {
                BoxNode leafNode;
                if (rootBox.Node != null)
                {
                    leafNode = rootBox.Node;
                }
                else
                {
                    leafNode = new BoxNode(rootBox);
                    rootBox.Node = leafNode;
                }

                boxCollection = new RadLinkedList<LayoutBox>();
                boxCollection.AddLast(leafNode);
            }
        }

        /// <summary>
        /// End nodes are removed with no other work. For a leaf or start node, the owning element's
        /// FirstLayoutBox first moves to the next box of that element. Change notifications then
        /// wrap the unlinking of flow links and the removal from the list.
        /// </summary>
        private void RemoveElementFromBoxCollection(RadLinkedListNode<LayoutBox> boxNode)
        {
            if (boxNode is BoxEndNode)
            {
                // if this is a EndBoxNode, do not set its Start as FirstLayoutBox
                // because the end box will be removed immediately.
                boxCollection.Remove(boxNode);
                return;
            }

            LayoutBox leaf = boxNode.Value;

            // Ensure the FirstLayoutBox points outside the box we are about to remove
            if (leaf == leaf.AssociatedDocumentElement.FirstLayoutBox)
            {
                LayoutBox nextSibling = GetNextSiblingForDocumentElement(leaf, leaf.AssociatedDocumentElement);
                leaf.AssociatedDocumentElement.FirstLayoutBox = nextSibling;
            }

            // The changing notification is raised while the box is still linked; the changed
            // notification is raised only after it has left the list.
            boxNode.Value.CallOnElementStructureChanging();

            if (boxNode.Value is FlowOrderedLayoutBox)
            {
                // Link 'Previous..Next' reference
                ((FlowOrderedLayoutBox)boxNode.Value).Unlink();
            }

            // Remove from list
            boxCollection.Remove(boxNode);

            // Cascade call OnElementStructureChanged
            boxNode.Value.CallOnElementStructureChanged(true);
        }

        /// <summary>
        /// Yields null when the first node's box is not a DocumentLayoutBox, for example a
        /// collection built over some other container box.
        /// </summary>
        public DocumentLayoutBox GetRootBox()
        {
            return boxCollection.First.Value as DocumentLayoutBox;
        }

        /// <summary>
        /// The insertion path depends on the existing box. For a container, the new box's
        /// start-to-end range goes before its start node; for a leaf, the new node goes directly
        /// before it.
        /// </summary>
        public void AddSiblingBefore(LayoutBox layoutBox, LayoutBox newSibling)
        {
            // if this is an composite element
            if (layoutBox.IsContainerBox)
            {
                AddContainerSiblingBefore(layoutBox, newSibling);
                return;
            }

            AddLeafSiblingBefore(layoutBox, newSibling);
        }

        /// <summary>
        /// For a container, the new range goes after the sibling's end node, past all of its
        /// children; for a leaf, right after its node.
        /// </summary>
        public void AddSiblingAfter(LayoutBox layoutBox, LayoutBox newSibling)
        {
            // if this is an composite element
            if (layoutBox.IsContainerBox)
            {
                AddContainerSiblingAfter(layoutBox, newSibling);
                return;
            }

            AddLeafSiblingAfter(layoutBox, newSibling);
        }

        public void AddChild(LayoutBox parent, LayoutBox child)
        {

            // Despite its name, this is true when the parent already had children. Only when the
            // parent was empty does the child become its document element's FirstLayoutBox below.
            bool thisIsFirstBoxInArray = HasChildren(parent);
            // if the child box is container add the last
            if (child.IsContainerBox)
            {
                // if the child box has children, add in before
                // start box NEW inside element OLD
                // end box NEW inside element OLD
                if (HasChildren(child))
                {
                    AddContainerChildBefore(parent, child);
                }
                else
                {
                    AddContainerChildBox(parent, child);
                }
            }
            else
            {
                AddLeafChildBox(parent, child);
            }

            if (!thisIsFirstBoxInArray)
            {
                if (child.AssociatedDocumentElement.FirstLayoutBox != child)
                {
                    child.AssociatedDocumentElement.FirstLayoutBox = child;
                }
            }
        }

        /// <summary>
        /// Always makes a fresh BoxNode, replacing any node the child held, and places it as the
        /// parent's last child, just before the parent's end node. The parent must be a container,
        /// since its Node is cast to BoxStartNode.
        /// </summary>
        public void AddLeafChildBox(LayoutBox parent, LayoutBox child)
        {
            parent.ValidateChild(child);
            BoxNode leaf = new BoxNode(child);
            child.Node = leaf;

            // insert the new leaf BEFORE the parent's end box
            BoxEndNode end = ((BoxStartNode)parent.Node).End;
            boxCollection.AddBefore(end, leaf);

            // Set child's paretnt om childrens as well
            child.SetParent(parent);
        }

        /// <summary>
        /// Appends a container as the parent's last child. A child without nodes gets a new empty
        /// start/end pair; one that has nodes reuses them. Both nodes are added one at a time
        /// before the parent's end node, and SetChildrenProperties then sets parent and
        /// DocumentCollection.
        /// </summary>
        public void AddContainerChildBox(LayoutBox parent, LayoutBox child)
        {
            parent.ValidateChild(child);

            BoxStartNode started;
            BoxEndNode ended;

            // Set child node
            if (child.Node == null)
            {
                started = new BoxStartNode(child);
                ended = new BoxEndNode(child);
                child.Node = started;
                PairStartEndNodes(started, ended);
            }
            else
            {
                started = (BoxStartNode)child.Node;
                ended = started.End;
            }

            // insert the new strat/end nodes BEFORE the parent's end box
            BoxEndNode end = ((BoxStartNode)parent.Node).End;
            boxCollection.AddBefore(end, started);
            boxCollection.AddBefore(end, ended);

            SetChildrenProperties(parent, child);
        }

        /// <summary>
        /// The parent of layoutBox validates the new box, so layoutBox must not be the root. The
        /// new box's range is inserted before the sibling's start node, so an existing box moves
        /// together with whatever lies between its start and end nodes.
        /// </summary>
        public void AddContainerSiblingBefore(LayoutBox layoutBox, LayoutBox newSibling)
        {
            // Validate childs
            LayoutBox parent = layoutBox.Parent;
            parent.ValidateChild(newSibling);

            // Set child node
            BoxStartNode started;
            BoxEndNode ended;
            if (newSibling.Node == null)
            {
                started = new BoxStartNode(newSibling);
                ended = new BoxEndNode(newSibling);
                // A new pair is chained by hand so that AddRangeBefore receives a closed two-node
                // range from start to end.
                started.Next = ended;
                ended.Previous = started;
                newSibling.Node = started;
                PairStartEndNodes(started, ended);
            }
            else
            {
                started = (BoxStartNode)newSibling.Node;
                ended = started.End;
            }

            BoxStartNode startBox = (BoxStartNode)layoutBox.Node;

            // Insert newsSibling range before the start sibling
            boxCollection.AddRangeBefore(startBox, started, ended);

            // Set proper children properties
            SetChildrenProperties(parent, newSibling);
        }

        public void AddContainerSiblingAfter(LayoutBox layoutBox, LayoutBox newSibling)
        {
            // Validate childs
            LayoutBox parent = layoutBox.Parent;
            parent.ValidateChild(newSibling);

            // Set child node
            BoxStartNode started;
            BoxEndNode ended;
            if (newSibling.Node == null)
            {
                started = new BoxStartNode(newSibling);
                ended = new BoxEndNode(newSibling);
                started.Next = ended;
                ended.Previous = started;
                newSibling.Node = started;
                PairStartEndNodes(started, ended);
            }
            else
            {
                started = (BoxStartNode)newSibling.Node;
                ended = started.End;
            }

            // Inserting after the sibling's end node rather than its start node places the new box
            // after all of the sibling's descendants.
            BoxEndNode endBox = ((BoxStartNode)layoutBox.Node).End;

            // Insert newSibling range after the sibling end box
            boxCollection.AddRangeAfter(endBox, started, ended);

            // Set proper children properties
            SetChildrenProperties(parent, newSibling);
        }

        /// <summary>
        /// Appends a container as parent's last child, carrying everything between its start and
        /// end nodes. Unlike AddContainerChildBox it does not call ValidateChild.
        /// MoveContainerChild relies on it to reinsert a range it has already spliced out.
        /// </summary>
        public void AddContainerChildBefore(LayoutBox parent, LayoutBox newBox)
        {
            BoxStartNode boxStart;
            BoxEndNode boxEnd;

            if (newBox.Node == null)
            {
                boxStart = new BoxStartNode(newBox);
                boxEnd = new BoxEndNode(newBox);
                newBox.Node = boxStart;
                boxStart.Next = boxEnd;
                boxEnd.Previous = boxStart;
                PairStartEndNodes(boxStart, boxEnd);
            }

            // Get a strat box
            BoxStartNode boxToAddBoxStart = (BoxStartNode)newBox.Node;
            BoxStartNode parentNode = (BoxStartNode)parent.Node;

            boxCollection.AddRangeBefore(parentNode.End, boxToAddBoxStart, boxToAddBoxStart.End);

            // Set proper children properties
            SetChildrenProperties(parent, newBox);
        }

        /// <summary>
        /// Sets the parent, then walks from the new box's start node up to but not including its
        /// end node, giving each box in the range the parent's DocumentCollection. The end node's
        /// box equals the start's, so it is covered. Example: for [S(p) a b E(p)] the boxes p, a
        /// and b are updated.
        /// </summary>
        private static void SetChildrenProperties(LayoutBox parent, LayoutBox newBox)
        {
            BoxStartNode childStart = (BoxStartNode)newBox.Node;
            newBox.SetParent(parent);

            // Verify the collection property is TRUE
            BoxNode n = childStart;
            while (n != childStart.End)
            {
                n.Value.DocumentCollection = parent.DocumentCollection;
                n = (BoxNode)n.Next;
            }
        }

        /// <summary>
        /// Removes a box and, for a container, all boxes under it. The FirstLayoutBox check below
        /// runs after the nodes have left the list; for leaf and start nodes
        /// RemoveElementFromBoxCollection has already made the same update before removal.
        /// </summary>
        public void RemoveChild(LayoutBox child)
        {
            BoxNode childValue = child.Node;

            if (childValue is BoxStartNode)
            {
                RemoveContainerChildBox(child);
            }
            else
            {
                RemoveLeafChildBox(child);
            }

            if (child == child.AssociatedDocumentElement.FirstLayoutBox)
            {
                LayoutBox nextSibling = GetNextSiblingForDocumentElement(child, child.AssociatedDocumentElement);
                child.AssociatedDocumentElement.FirstLayoutBox = nextSibling;
            }
        }

        /// <summary>
        /// Only single-node leaves are accepted; a box whose Node is a start or end node makes this
        /// throw.
        /// </summary>
        private void RemoveLeafChildBox(LayoutBox child)
        {
            BoxNode boxToRemove = child.Node;

            if (boxToRemove is BoxStartNode || boxToRemove is BoxEndNode)
            {
                throw new InvalidOperationException("Child to remove should be leaf");
            }

            RemoveElementFromBoxCollection(boxToRemove);
        }

        /// <summary>
        /// Children are removed depth-first through RemoveChild, each next sibling being read
        /// before its predecessor is removed, because removal unlinks the node it would be read
        /// from. The end node goes before the start node; the end-node path skips notifications, so
        /// these happen once, for the start node.
        /// </summary>
        private void RemoveContainerChildBox(LayoutBox container)
        {
            LayoutBox boxToStop = GetFirstChild(container);

            LayoutBox childToRemove = null;

            while (boxToStop != null)
            {
                childToRemove = boxToStop;
                boxToStop = GetNextSibling(boxToStop);
                RemoveChild(childToRemove);
            }

            BoxStartNode childNodes = (BoxStartNode)container.Node;
            RemoveElementFromBoxCollection(childNodes.End);
            RemoveElementFromBoxCollection(childNodes);
        }

        /// <summary>
        /// Only InlineLayoutBox siblings are accepted. The new box always gets a fresh BoxNode
        /// placed right after the existing node, and it takes the existing box's parent.
        /// </summary>
        public void AddLeafSiblingAfter(LayoutBox layoutBox, LayoutBox newSibling)
        {
            if (!(newSibling is InlineLayoutBox))
            {
                throw new InvalidOperationException("Cannot add sibling from different type!");
            }

            BoxNode node = new BoxNode(newSibling);
            newSibling.Node = node;
            boxCollection.AddAfter(layoutBox.Node, node);

            // Set proper parrent
            newSibling.SetParent(layoutBox.Parent);
        }

        public void AddLeafSiblingBefore(LayoutBox layoutBox, LayoutBox newSibling)
        {
            if (!(newSibling is InlineLayoutBox))
            {
                throw new InvalidOperationException("Cannot add sibling from different type!");
            }

            BoxNode node = new BoxNode(newSibling);
            newSibling.Node = node;
            boxCollection.AddBefore(layoutBox.Node, node);

            // When both boxes belong to the same document element and the existing box was its
            // first, the new box now stands in front and becomes FirstLayoutBox.
            if (layoutBox.AssociatedDocumentElement == newSibling.AssociatedDocumentElement)
            {
                if (layoutBox.AssociatedDocumentElement.FirstLayoutBox == layoutBox)
                {
                    layoutBox.AssociatedDocumentElement.FirstLayoutBox = newSibling;
                }
            }

            // Set proper parrent
            newSibling.SetParent(layoutBox.Parent);
        }

        /// <summary>
        /// Nothing is removed when there is no next node or the next node is an end node, which
        /// means layoutBox is its parent's last child.
        /// </summary>
        public void RemoveLeafSiblingAfter(LayoutBox layoutBox)
        {
            // get the next box
            BoxNode next = (BoxNode)layoutBox.Node.Next;
            if ((next != null) && !(next is BoxEndNode))
            {
                RemoveElementFromBoxCollection(next);
            }
        }

        /// <summary>
        /// Returns at once for a paragraph with no children. The walk goes in runs: it skips
        /// non-span boxes, merges the run of spans from there with no document-element limit, then
        /// skips past the spans that remain. Each child is cast to InlineLayoutBox, so the
        /// paragraph must hold only inline boxes.
        /// </summary>
        public void MergeLongWords(ParagraphLayoutBox paragraphLayoutBox)
        {
            if (!HasChildren(paragraphLayoutBox))
            {
                return;
            }

            InlineLayoutBox currentBox = (InlineLayoutBox)GetFirstChild(paragraphLayoutBox);

            while (currentBox != null)
            {
                while ((currentBox != null) && !(currentBox is SpanLayoutBox))
                {
                    currentBox = (InlineLayoutBox)GetNextSibling(currentBox);
                }

                MergeLongWordsFromBox(currentBox, null);

                while (currentBox is SpanLayoutBox)
                {
                    currentBox = (InlineLayoutBox)GetNextSibling(currentBox);
                }
            }
        }

        /// <summary>
        /// Skips forward to the first span, then compares the current span with its next sibling.
        /// When they may merge, the next span's text is appended, that span is removed, and the
        /// loop stays on the current span so the following one is tried too. Example: mergeable
        /// spans "in", "ter", "nal" become one span "internal" after two merges on the same box.
        /// </summary>
        public void MergeLongWordsFromBox(InlineLayoutBox layoutBox, DocumentElement associatedDocumentElement)
        {
            while ((layoutBox != null) && !(layoutBox is SpanLayoutBox))
            {
                layoutBox = (InlineLayoutBox)GetNextSibling(layoutBox);
            }

            bool isChanged = false;
            SpanLayoutBox currentLayoutBox = layoutBox as SpanLayoutBox;

            while (currentLayoutBox != null
                && (associatedDocumentElement == null || associatedDocumentElement == currentLayoutBox.AssociatedDocumentElement))
            {
                // This is null when the next sibling is not a span or there is none; moving onto
                // it then ends the loop.
                SpanLayoutBox nextLayoutBox = GetNextSibling(currentLayoutBox) as SpanLayoutBox;

                if (nextLayoutBox != null 
                    && !currentLayoutBox.IsReadonly
                    && !nextLayoutBox.IsFormattingSymbol
                    && nextLayoutBox.AssociatedDocumentElement == currentLayoutBox.AssociatedDocumentElement
                    && currentLayoutBox.ShouldMerge(nextLayoutBox))
                {
                    currentLayoutBox.Text += nextLayoutBox.Text;
                    // The text grew, so its measured size is invalidated before the absorbed span
                    // is removed.
                    currentLayoutBox.InvalidateTextMeasure();
                    this.RemoveChild(nextLayoutBox);

                    isChanged = true;
                }
                else
                {
                    currentLayoutBox = nextLayoutBox;
                }
            }

            // Relayout is requested only with an element limit and only if at least one merge
            // happened.
            if (associatedDocumentElement != null && isChanged)
            {
                associatedDocumentElement.InvalidateAssociatedBoxesLayout();
            }
        }

        /// <summary>
        /// Joins secondBox into firstBox at node level. It skips the ShouldMerge check and child
        /// renumbering that MergeBoxNodes does. The second box's element is then notified of
        /// removal and the first box's layout is invalidated. Both boxes must be containers.
        /// </summary>
        public void MergeTwoLayoutBoxes(LayoutBox firstBox, LayoutBox secondBox)
        {
            this.MergeBoxNodesInternal((BoxStartNode)firstBox.Node, (BoxStartNode)secondBox.Node);

            secondBox.AssociatedDocumentElement.CallOnRemoved();

            firstBox.InvalidateLayoutAfterEdit();
        }

        /// <summary>
        /// Merges two adjacent containers only when ShouldMerge allows. Table rows are merged cell
        /// by cell through MergeTableRowBoxes instead. When the second box is a paragraph, its
        /// children continue the first's ChildIndex sequence: if the first's last child has index
        /// 4, they become 5, 6 and so on. This needs the first box to have a child.
        /// </summary>
        private void MergeBoxNodes(BoxStartNode boxNodeFirstStart, BoxStartNode boxNodeSecondStart)
        {
            if (!boxNodeFirstStart.Value.ShouldMerge(boxNodeSecondStart.Value))
            {
                return;
            }

            if (boxNodeFirstStart.Value is TableRowLayoutBox)
            {
                this.MergeTableRowBoxes((TableRowLayoutBox)boxNodeFirstStart.Value, (TableRowLayoutBox)boxNodeSecondStart.Value);
                return;
            }

            if (boxNodeSecondStart.Value is ParagraphLayoutBox)
            {
                int nextChildIndex = boxNodeFirstStart.Value.ChildLayoutBoxes.Last.ChildIndex + 1;

                foreach (LayoutBox childBox in boxNodeSecondStart.Value.ChildLayoutBoxes)
                {
                    childBox.ChildIndex = nextChildIndex++;
                }
            }

            this.MergeBoxNodesInternal(boxNodeFirstStart, boxNodeSecondStart);
        }

        /// <summary>
        /// Joins two adjacent containers by pairing the first start node with the second end node
        /// and removing the two nodes in between. Example: [S1 a b E1][S2 c d E2] becomes [S1 a b c
        /// d E2], with E2 now carrying the first box. The first's last child and the second's first
        /// child are read before relinking.
        /// </summary>
        private void MergeBoxNodesInternal(BoxStartNode boxNodeFirstStart, BoxStartNode boxNodeSecondStart)
        {
            BoxEndNode boxNodeFirstEnd = boxNodeFirstStart.End;
            BoxEndNode boxNodeSecondEnd = boxNodeSecondStart.End;

            BoxStartNode lastChildBox = GetLastChild(boxNodeFirstStart) as BoxStartNode;
            BoxStartNode firstChildBox = GetFirstChild(boxNodeSecondStart) as BoxStartNode;
            PairStartEndNodes(boxNodeFirstStart, boxNodeSecondEnd);

            RemoveElementFromBoxCollection(boxNodeFirstEnd);
            // The second start node still carries the second box, so its FirstLayoutBox update and
            // notifications apply to that box.
            RemoveElementFromBoxCollection(boxNodeSecondStart);

            boxNodeFirstStart.Value.InvalidateMeasure();
            boxNodeFirstStart.Value.InvalidateArrange();
            // Records which box absorbed the second one.
            boxNodeSecondStart.Value.MergedWithBox = boxNodeFirstStart.Value;

            // If this is container box check if the last child box can be merged with the first child and if so - merge them.
            if (lastChildBox != null && firstChildBox != null)
            {
                this.MergeBoxNodes(lastChildBox, firstChildBox);
            }
        }

        /// <summary>
        /// Does nothing for an empty root. Otherwise it merges from the root's first child, sets
        /// ContainersMerged, and invalidates the root's measure and arrange afterwards.
        /// </summary>
        public void MergeContainers()
        {
            DocumentLayoutBox rootBox = GetRootBox();

            if (rootBox.ChildLayoutBoxes.First == null)
            {
                return;
            }

            rootBox.ContainersMerged = true;
            MergeContainers(rootBox.ChildLayoutBoxes.First);
            rootBox.InvalidateMeasure();
            rootBox.InvalidateArrange();
        }

        public void MergeContainers(LayoutBox fromBox)
        {
            // A leaf has no start node and is ignored.
            BoxStartNode fromBoxNode = fromBox.Node as BoxStartNode;

            if (fromBoxNode != null)
            {
                MergeContainers(fromBoxNode);
            }
        }

        /// <summary>
        /// When starting from the root's first child, table row slices are merged before any
        /// containers. The walk then compares fromBoxNode with each next sibling. After a merge,
        /// the same box is compared with the sibling after the absorbed one, so a run of three
        /// mergeable boxes becomes one; otherwise the walk advances.
        /// </summary>
        private void MergeContainers(BoxStartNode fromBoxNode)
        {
            DocumentLayoutBox rootBox = GetRootBox();

            if (rootBox != null && fromBoxNode.Value == rootBox.ChildLayoutBoxes.First)
            {
                this.MergeTableRowSlices();
            }

            BoxStartNode nextSibling = GetNextSibling(fromBoxNode) as BoxStartNode;

            while (nextSibling != null)
            {
                if (fromBoxNode.Value.ShouldMerge(nextSibling.Value))
                {
                    this.MergeBoxNodes(fromBoxNode, nextSibling);
                }
                else
                {
                    fromBoxNode = nextSibling;
                }

                nextSibling = GetNextSibling(fromBoxNode) as BoxStartNode;
            }
        }

        /// <summary>
        /// Runs only when the document is in paged mode, or its previous mode was paged. It visits
        /// each table placed directly in a section, and nested tables are reached through the
        /// per-table overload. The foreach casts each root child to SectionLayoutBox.
        /// </summary>
        private void MergeTableRowSlices()
        {
            DocumentLayoutBox rootBox = GetRootBox();

            if (rootBox == null)
            {
                return;
            }

            if ((rootBox.AssociatedDocument.LayoutMode != DocumentLayoutMode.Paged) &&
                !(rootBox.PrevoiusLayoutMode.HasValue && rootBox.PrevoiusLayoutMode == DocumentLayoutMode.Paged))
            {
                return;
            }

            foreach (SectionLayoutBox sectionLayoutBox in rootBox.ChildLayoutBoxes)
            {
                foreach (LayoutBox layoutBox in sectionLayoutBox.ChildLayoutBoxes)
                {
                    TableLayoutBox tableLayoutBox = layoutBox as TableLayoutBox;
                    if (tableLayoutBox != null)
                    {
                        this.MergeTableRowSlices(tableLayoutBox);
                    }
                }
            }
        }

        /// <summary>
        /// Rows are copied to a list first, because merging a slice removes it from the table's
        /// children while they would still be enumerated. Each slice is merged into the row it was
        /// sliced from. Tables nested in the cells of the remaining rows are then handled
        /// recursively.
        /// </summary>
        private void MergeTableRowSlices(TableLayoutBox tableBox)
        {
            List<LayoutBox> tableRows = new List<LayoutBox>();

            foreach (TableRowLayoutBox rowBox in tableBox.ChildLayoutBoxes)
            {
                tableRows.Add(rowBox);
            }

            foreach (TableRowLayoutBox rowBox in tableRows)
            {
                if (rowBox.IsSlice)
                {
                    MergeTableRowBoxes(rowBox.SliceFromRow, rowBox);
                }
            }

            foreach (TableRowLayoutBox rowBox in tableBox.ChildLayoutBoxes)
            {
                foreach (TableCellLayoutBox cellBox in rowBox.ChildLayoutBoxes)
                {
                    foreach (LayoutBox item in cellBox.ChildLayoutBoxes)
                    {
                        TableLayoutBox tableLayoutBox = item as TableLayoutBox;
                        if (tableLayoutBox != null)
                        {
                            this.MergeTableRowSlices(tableLayoutBox);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Splits a container at fromLayoutBox: that child and every later child move into
        /// newLayoutBox, placed right after boxToSplit. With fromLayoutBox null, newLayoutBox
        /// starts empty. The new box gets boxToSplit's parent even when boxToSplit is a leaf and no
        /// nodes change.
        /// </summary>
        public void SplitContainer(LayoutBox boxToSplit, LayoutBox fromLayoutBox, LayoutBox newLayoutBox)
        {
            BoxStartNode startBoxNode = boxToSplit.Node as BoxStartNode;
            if (startBoxNode != null)
            {
                this.SplitContainer(startBoxNode, fromLayoutBox, newLayoutBox);
            }

            newLayoutBox.SetParent(boxToSplit.Parent);
        }

        /// <summary>
        /// Inserts a new end node and the new box's start node before the split point, then swaps
        /// pairings. Example: [S a b c E] split at b gives [S a E' S' b c E]; E' closes S, and E is
        /// re-paired with S', taking the new box as its Value.
        /// </summary>
        private void SplitContainer(BoxStartNode boxToSplitStart, LayoutBox fromLayoutBox, LayoutBox newLayoutBox)
        {
            BoxNode nodeToSplit = boxToSplitStart.End;

            if (fromLayoutBox != null)
            {
                nodeToSplit = fromLayoutBox.Node;
            }

            BoxEndNode boxToSplitEnd = boxToSplitStart.End;

            BoxStartNode newStartNode = new BoxStartNode(newLayoutBox);
            newLayoutBox.Node = newStartNode;

            // The new end node is created for the box being split, so the first half is closed by
            // a node carrying its own box.
            BoxEndNode newEndNode = new BoxEndNode(boxToSplitStart.Value);

            boxCollection.AddBefore(nodeToSplit, newEndNode);
            boxCollection.AddBefore(nodeToSplit, newStartNode);

            PairStartEndNodes(boxToSplitStart, newEndNode);
            PairStartEndNodes(newStartNode, boxToSplitEnd);
        }

        /// <summary>
        /// Yields null when the box is its parent's last child.
        /// </summary>
        public static LayoutBox GetNextSibling(LayoutBox box)
        {
            BoxNode boxNode = GetNextSibling(box.Node);
            if (boxNode == null)
            {
                return null;
            }

            return boxNode.Value;
        }

        /// <summary>
        /// When the box has no previous sibling, climbs start nodes while counting levels up to a
        /// FlowOrderedLayoutBox ancestor, jumps to its PreviousBox's end node, then steps back
        /// levels minus one nodes. Example: a leaf first in a flow-ordered parent reaches levels 2
        /// at the parent. One step back from the previous box's end node lands on that box's last
        /// child. This yields null when there is no PreviousBox.
        /// </summary>
        public static LayoutBox GetPreviousSiblingForDocumentElementOnSamelevel(LayoutBox box, DocumentElement owner = null)
        {
            LayoutBox neighbor = GetPreviousSibling(box);

            if (neighbor == null)
            {
                int levels = 0;
                BoxNode node = box.Node;

                // A leaf counts one level and starts from its preceding node; a container starts
                // from its own start node.
                if (!(node is BoxStartNode))
                {
                    levels++;
                    node = node.Previous as BoxNode;
                }

                while (node is BoxStartNode)
                {
                    levels++;

                    if (node.Value is FlowOrderedLayoutBox) // to eliminate all Document layout boxes
                    {
                        FlowOrderedLayoutBox prevBox = ((FlowOrderedLayoutBox)node.Value).PreviousBox;
                        if (prevBox == null)
                        {
                            return null;
                        }

                        node = prevBox.Node is BoxStartNode ? ((BoxStartNode)prevBox.Node).End : prevBox.Node;
                        break;
                    }

                    node = node.Previous as BoxNode;
                }

                // After the jump, node is the previous flow box's end node, and each step back
                // from there moves one node in the chain.
                while (node != null && levels > 1)
                {
                    levels--;
                    node = node.Previous as BoxNode;
                }

                if (node != null)
                {
                    // With owner given, the node just after the found one must belong to owner. In
                    // the example above that node is the previous flow box's end node.
                    if (owner == null || node.Next.Value.AssociatedDocumentElement == owner)
                    {
                        neighbor = node.Value;
                    }
                }
            }

            return neighbor;
        }

        /// <summary>
        /// Mirror of the previous-sibling search. Example: a leaf that is last in a flow parent
        /// reaches the parent's end node, levels 2, then jumps to the next flow box's start node,
        /// and one step forward reaches its first child. Table cells follow NextAssociatedBox
        /// instead of NextBox. A missing or childless next box ends the search with null.
        /// </summary>
        public static LayoutBox GetNextSiblingForDocumentElementOnSameLevel(LayoutBox box, DocumentElement owner = null)
        {
            LayoutBox neighbor = GetNextSibling(box);

            if (neighbor == null)
            {
                int levels = 0;
                BoxNode node = box.Node;

                if (node is BoxStartNode)
                {
                    node = ((BoxStartNode)node).End;
                }
                else
                {
                    node = node.Next as BoxNode;
                    levels++;
                }

                while (node is BoxEndNode)
                {
                    levels++;

                    if (node.Value is FlowOrderedLayoutBox)
                    {
                        FlowOrderedLayoutBox nextBox;

                        if (node.Value is TableCellLayoutBox)
                        {
                            nextBox = ((FlowOrderedLayoutBox)node.Value).NextAssociatedBox;
                        }
                        else
                        {
                            nextBox = ((FlowOrderedLayoutBox)node.Value).NextBox;
                        }

                        // Boxes that are not created, terminate the search
                        if (nextBox == null || !HasChildren(nextBox))
                        {
                            return null;
                        }

                        node = nextBox.Node;
                        break;
                    }

                    node = node.Next as BoxNode;
                }

                while (node != null && levels > 1)
                {
                    levels--;
                    node = node.Next as BoxNode;
                }

                if (node != null)
                {
                    // With owner given, the found box's parent must belong to owner, and a
                    // DocumentLayoutBox never matches since it has no parent to check.
                    if (owner == null || (!(node.Value is DocumentLayoutBox) && GetParent(node.Value).AssociatedDocumentElement == owner))
                    {
                        neighbor = node.Value;
                    }
                }
            }

            return neighbor;
        }

        /// <summary>
        /// Finds the nearest earlier box of the same runtime type, with any InlineLayoutBox subtype
        /// matching an inline box. With owner given, the result is dropped unless it or its parent
        /// belongs to owner.
        /// </summary>
        public static LayoutBox GetPreviousSiblingForDocumentElement(LayoutBox box, DocumentElement owner = null)
        {
            Type boxType = box.GetType();

            if (box is InlineLayoutBox)
            {
                boxType = typeof(InlineLayoutBox);
            }

            LayoutBox previousBox = GetPreviousElementOfType(box, boxType);

            if (owner != null && previousBox != null)
            {
                if (previousBox.AssociatedDocumentElement != owner && GetParent(previousBox).AssociatedDocumentElement != owner)
                {
                    previousBox = null;
                }
            }

            return previousBox;
        }

        /// <summary>
        /// Same as the previous-box search but forward, with the same inline widening and the same
        /// owner filter on the box or its parent.
        /// </summary>
        public static LayoutBox GetNextSiblingForDocumentElement(LayoutBox box, DocumentElement owner = null)
        {
            Type boxType = box.GetType();

            if (box is InlineLayoutBox)
            {
                boxType = typeof(InlineLayoutBox);
            }

            LayoutBox nextBox = GetNextElementOfType(box, boxType);

            if (owner != null && nextBox != null)
            {
                if (nextBox.AssociatedDocumentElement != owner && GetParent(nextBox).AssociatedDocumentElement != owner)
                {
                    nextBox = null;
                }
            }

            return nextBox;
        }

        /// <summary>
        /// Flow-ordered boxes follow their own NextBox link, which can lead outside the current
        /// parent; other boxes use the next sibling in list order.
        /// </summary>
        internal static LayoutBox GetNextLogicalSibling(LayoutBox currentBox)
        {
            if (currentBox is FlowOrderedLayoutBox)
            {
                return ((FlowOrderedLayoutBox)currentBox).NextBox;
            }
            else
            {
                return GetNextSibling(currentBox);
            }
        }

        /// <summary>
        /// Flow-ordered boxes follow PreviousBox; other boxes use the previous sibling in list
        /// order.
        /// </summary>
        internal static LayoutBox GetPreviousLogicalSibling(LayoutBox currentBox)
        {
            if (currentBox is FlowOrderedLayoutBox)
            {
                return ((FlowOrderedLayoutBox)currentBox).PreviousBox;
            }
            else
            {
                return GetPreviousSibling(currentBox);
            }
        }

        /// <summary>
        /// Matches the exact runtime type, without the inline widening that
        /// GetNextSiblingForDocumentElement applies.
        /// </summary>
        public static LayoutBox GetNextElementOfSameType(LayoutBox box)
        {
            Type t = box.GetType();
            return GetNextElementOfType(box, t);
        }

        /// <summary>
        /// Starts at box's logical next if it has one, otherwise at the raw next node. A leaf or
        /// start node of the type is returned at once. An end node of the type, other than box
        /// itself, is also returned, because the walk is leaving a matching container. Other end
        /// nodes jump through their logical next, so flow chains are followed rather than list
        /// order. Yields null at the end of the list.
        /// </summary>
        public static LayoutBox GetNextElementOfType(LayoutBox box, Type type)
        {
            LayoutBox logicalNext = GetNextLogicalSibling(box);
            BoxNode node = (BoxNode)box.Node.Next;

            if (logicalNext != null)
            {
                node = logicalNext.Node;
            }

            LayoutBox ret = null;

            while (node != null)
            {
                if (node is BoxEndNode)
                {
                    if (type.IsInstanceOfType(node.Value) && node.Value != box)
                    {
                        return node.Value;
                    }

                    LayoutBox next = GetNextLogicalSibling(node.Value);
                    if (next != null)
                    {
                        node = next.Node;
                    }
                    else
                    {
                        node = (BoxNode)node.Next;
                    }
                }
                else
                {
                    if (type.IsInstanceOfType(node.Value))
                    {
                        ret = node.Value;
                        break;
                    }
                    else
                    {
                        node = (BoxNode)node.Next;
                    }
                }
            }

            return ret;
        }

        public static LayoutBox GetPreviousElementOfSameType(LayoutBox box)
        {
            Type t = box.GetType();
            return GetPreviousElementOfType(box, t);
        }

        /// <summary>
        /// Mirror of GetNextElementOfType walking backwards. A start node of the type other than
        /// box is returned when the walk leaves a matching container, and a leaf or end node of the
        /// type is returned at once.
        /// </summary>
        public static LayoutBox GetPreviousElementOfType(LayoutBox box, Type type)
        {
            LayoutBox logicalPrevious = GetPreviousLogicalSibling(box);
            BoxNode node = (BoxNode)box.Node.Previous;

            if (logicalPrevious != null)
            {
                node = logicalPrevious.Node;

                // Entering a container from behind means starting at its end node, so its children
                // are searched in reverse.
                if(node is BoxStartNode)
                {
                    node = ((BoxStartNode)node).End;
                }
            }

            LayoutBox ret = null;

            while (node != null)
            {
                if (node is BoxStartNode)
                {
                    if (type.IsInstanceOfType(node.Value) && node.Value != box)
                    {
                        return node.Value;
                    }

                    LayoutBox next = GetPreviousLogicalSibling(node.Value);
                    if (next != null)
                    {
                        node = next.Node;
                        if (node is BoxStartNode)
                        {
                            node = ((BoxStartNode)node).End;
                        }
                    }
                    else
                    {
                        node = (BoxNode) node.Previous;
                    }
                }
                else
                {
                    if (type.IsInstanceOfType(node.Value))
                    {
                        ret = node.Value;
                        break;
                    }
                    else
                    {
                        node = (BoxNode)node.Previous;
                    }
                }
            }

            return ret;
        }

        /// <summary>
        /// Flow-ordered boxes answer from NextAssociatedBox. Other boxes take the next box on the
        /// same level and keep it only if it belongs to the given element.
        /// </summary>
        public static LayoutBox GetNextAssociatedLayoutBox(LayoutBox box, DocumentElement associatedDocumentElement)
        {
            if (box is FlowOrderedLayoutBox)
            {
                return ((FlowOrderedLayoutBox)box).NextAssociatedBox;
            }

            // Get the last box for document element
            LayoutBox neighbor = GetNextSiblingForDocumentElementOnSameLevel(box, null);
            if (neighbor == null || neighbor.AssociatedDocumentElement != associatedDocumentElement)
            {
                return null;
            }

            return neighbor;
        }

        public static LayoutBox GetPreviousSibling(LayoutBox box)
        {
            BoxNode boxNode = GetPreviousSibling(box.Node);
            if (boxNode == null)
            {
                return null;
            }

            return boxNode.Value;
        }

        /// <summary>
        /// A leaf never has children; a container has them when something lies between its start
        /// and end nodes.
        /// </summary>
        public static bool HasChildren(LayoutBox box)
        {
            BoxStartNode boxStartNode = box.Node as BoxStartNode;
            if (boxStartNode == null)
            {
                return false;
            }

            return HasChildren(boxStartNode);
        }

        /// <summary>
        /// Counts direct children only, by walking siblings; nested boxes are not included, and a
        /// leaf gives 0.
        /// </summary>
        public static int GetChildrenCount(LayoutBox box)
        {
            BoxStartNode boxStartNode = box.Node as BoxStartNode;
            if (boxStartNode == null)
            {
                return 0;
            }

            return GetChildrenCount(boxStartNode);
        }

        public static LayoutBox GetFirstChild(LayoutBox box)
        {
            BoxStartNode boxStartNode = box.Node as BoxStartNode;
            if (boxStartNode == null)
            {
                return null;
            }

            BoxNode firstChild = GetFirstChild(boxStartNode);
            if (firstChild == null)
            {
                return null;
            }

            return firstChild.Value;
        }

        /// <summary>
        /// The node before the end node is either a leaf or a container child's end node, which the
        /// private overload maps back to that child.
        /// </summary>
        public static LayoutBox GetLastChild(LayoutBox box)
        {
            BoxStartNode boxStartNode = box.Node as BoxStartNode;
            if (boxStartNode == null)
            {
                return null;
            }

            BoxNode lastChild = GetLastChild(boxStartNode);
            if (lastChild == null)
            {
                return null;
            }

            return lastChild.Value;
        }

        /// <summary>
        /// Puts a new span box into the node of an existing box, so it keeps that position and
        /// parent, and takes over the FirstLayoutBox role if the old box had it. The old box
        /// receives both notifications and still references the node afterwards.
        /// </summary>
        public static void ReplaceLayoutBox(LayoutBox boxWithNodeToUpdate, SpanLayoutBox newNodeValue)
        {
            boxWithNodeToUpdate.CallOnElementStructureChanging();

            BoxNode node = boxWithNodeToUpdate.Node;

            if (node.Value.AssociatedDocumentElement.FirstLayoutBox == node.Value)
            {
                node.Value.AssociatedDocumentElement.FirstLayoutBox = newNodeValue;
            }

            node.Value = newNodeValue;
            newNodeValue.Node = node;
            newNodeValue.SetParent(boxWithNodeToUpdate.Parent);

            boxWithNodeToUpdate.CallOnElementStructureChanged(true);
        }

        /// <summary>
        /// Walks back to the first sibling; the node before the first child is the parent's start
        /// node. Example: in [S(p) a b E(p)], from b the walk reaches a and stops, and the node
        /// before a is S(p), giving p. This yields null for the root, whose node has no
        /// predecessor.
        /// </summary>
        public static LayoutBox GetParent(LayoutBox child)
        {
            BoxNode topSibling = null;
            BoxNode node = child.Node;
            while (node != null)
            {
                topSibling = node;
                node = GetPreviousSibling(node);
            }

            if (topSibling == null || topSibling.Previous == null)
            {
                return null;
            }

            return topSibling.Previous.Value;
        }

        /// <summary>
        /// A container's last child is removed with its own children, through
        /// RemoveContainerChildBox.
        /// </summary>
        public void RemoveLastChild(LayoutBox parent)
        {
            BoxStartNode boxStartNode = parent.Node as BoxStartNode;
            if (boxStartNode == null)
            {
                return;
            }

            BoxNode lastChild = GetLastChild(boxStartNode);
            if (lastChild == null)
            {
                return;
            }

            if (lastChild is BoxStartNode)
            {
                RemoveContainerChildBox(lastChild.Value);
            }
            else
            {
                RemoveElementFromBoxCollection(lastChild);
            }
        }

        /// <summary>
        /// Reads each next sibling before removing the current one, as RemoveContainerChildBox
        /// does. The parent itself stays, and its measure is invalidated up to the root.
        /// </summary>
        public void ClearChildren(LayoutBox layoutBoxParent)
        {
            LayoutBox layoutBoxToStop = GetFirstChild(layoutBoxParent);
            while (layoutBoxToStop != null)
            {
                LayoutBox layoutBox = layoutBoxToStop;
                layoutBoxToStop = GetNextSibling(layoutBoxToStop);
                RemoveChild(layoutBox);
            }
            layoutBoxParent.InvalidateMeasureUpToTheRoot();
        }

        /// <summary>
        /// While this is true, each verification method below returns immediately, so none of their
        /// checks run.
        /// </summary>
        static readonly bool stopVerification = true;
        // change to TRUE to stop verification
        // NOTE: the verification process could quite slow down the execution, since it enumerates all boxes in the Document

        internal void VerifyCollectionStructure()
        {
            if (stopVerification)
            {
                return;
            }
            VerifyCollectionStructure(false);
        }

        /// <summary>
        /// A failed condition throws only when throwException is true; otherwise it has no effect.
        /// </summary>
        private void Assert(bool condition, string message, bool throwException)
        {
            if (!condition && throwException)
            {
                throw new InvalidOperationException("VerifyCollectionStructure error: " + message);
            }
        }

        /// <summary>
        /// Once the flag allows it, checks that each box points back at its node and at this
        /// collection, that spans are consistent, that Previous and Next links agree, and that
        /// start and end pairs nest with correct parents.
        /// </summary>
        internal void VerifyCollectionStructure(bool throwException)
        {
            if (stopVerification)
            {
                return;
            }

            //Verify Foreach Node check Node.Value.Document.Collection refernce
            foreach (LayoutBox item in boxCollection)
            {
                Assert(item == item.Node.Value, "Invalid Box/Node relation", throwException);
                Assert(item.DocumentCollection == this, "Invalid DocumentCollection Property", throwException);
            }

            VerifySpanCorrectness(throwException);

            //Verify Previous/Next node references 
            RadLinkedListNode<LayoutBox> node = boxCollection.First;
            RadLinkedListNode<LayoutBox> lastNode = null;
            while (node != null)
            {
                Assert(node.Previous == lastNode, "Invalid Previous node reference", throwException);
                if (lastNode != null)
                {
                    Assert(lastNode.Next == node, "Found improper previous/next relation", throwException);
                }
                lastNode = node;
                node = node.Next;
            }

            VerifyProperParent(throwException);
        }

        internal void VerifySpanCorrectness()
        {
            if (stopVerification)
            {
                return;
            }
            this.VerifySpanCorrectness(false);
        }

        /// <summary>
        /// Each span box must have text. In paragraphs whose boxes were created from content, that
        /// text must be a single character or contain no space. All boxes of one Span must sit
        /// under one paragraph, tracked in visitedSpans. The casts assume the span box's parent
        /// belongs to a Paragraph.
        /// </summary>
        internal void VerifySpanCorrectness(bool throwException)
        {
            if (stopVerification)
            {
                return;
            }

            Dictionary<Span, Paragraph> visitedSpans = new Dictionary<Span, Paragraph>();
            foreach (LayoutBox item in boxCollection)
            {
                if (!(item is SpanLayoutBox))
                {
                    continue;
                }

                string text = ((SpanLayoutBox)item).Text;
                Paragraph paragraphParent = (Paragraph)GetParent(item).AssociatedDocumentElement;

                Assert(!string.IsNullOrEmpty(text), "Cannot have SpanLayoutBox with empty text", throwException);

                if (paragraphParent.FirstLayoutBox.AreLayoutBoxesCreatedFromContent)
                {
                    Assert(!string.IsNullOrEmpty(text) && (text.Length == 1 || !text.Contains(" ")), "SpanLayoutBox not fragmented.", throwException);
                }

                Span span = (Span)item.AssociatedDocumentElement;
                Paragraph tempParent = null;
                if (visitedSpans.TryGetValue(span, out tempParent))
                {
                    Assert(tempParent == paragraphParent, "", throwException);
                }
                else
                {
                    visitedSpans[span] = paragraphParent;
                }
            }
        }

        internal void VerifyProperParent(bool throwException)
        {
            if (stopVerification)
            {
                return;
            }

            // Replays nesting with a stack: a start node pushes, an end node pops and must match
            // it both ways, and a leaf's Parent must be the innermost open container.
            // levelAssociatedDocuments records the element seen at each depth.
            Stack<BoxStartNode> stack = new Stack<BoxStartNode>();
            RadLinkedListNode<LayoutBox> current = boxCollection.First;
            List<DocumentElement> levelAssociatedDocuments = new List<DocumentElement>();
            int currentLevel = -1;

            while (current != null)
            {
                if (current is BoxStartNode)
                {
                    stack.Push((BoxStartNode)current);

                    currentLevel++;

                    if (levelAssociatedDocuments.Count <= currentLevel)
                    {
                        levelAssociatedDocuments.Add(null);
                    }

                    if (levelAssociatedDocuments[currentLevel] != current.Value.AssociatedDocumentElement)
                    {
                        levelAssociatedDocuments[currentLevel] = current.Value.AssociatedDocumentElement;
                    }
                }
                else
                {
                    if (current is BoxEndNode)
                    {
                        BoxEndNode endNode = (BoxEndNode)current;
                        Assert(stack.Count > 0, "Invalid collection structure", throwException);
                        BoxStartNode startNode = stack.Pop();

                        Assert(startNode.Value == endNode.Value, "Invalid Start/End Value", throwException);
                        
                        if (startNode.End != endNode)
                        {
                            Assert(startNode.End == endNode, "Invalid Start/End pair structure", throwException);
                        }

                        Assert(endNode.Start == startNode, "Invalid start", throwException);

                        currentLevel--;
                    }
                    else
                    {
                        BoxStartNode parentStartNode = stack.ProbePeek();

                        if (parentStartNode != null)
                        {
                            if (current.Value.Parent != parentStartNode.Value)
                            {
                                Assert(current.Value.Parent == parentStartNode.Value, "Invalid parent", throwException);
                            }
                        }
                    }
                }

                current = current.Next;
            }
        }

        /// <summary>
        /// Writes one line per node, indented four spaces per open container, giving node type,
        /// box, child index, box hash, element hash and element index, plus SLICE for sliced rows.
        /// An end node prints at its container's depth before the indent shrinks. An end node with
        /// no container open stops the output.
        /// </summary>
        public override string ToString()
        {
            StringBuilder builder = new StringBuilder();
            RadLinkedListNode<LayoutBox> node = boxCollection.First;

            string indention = string.Empty;

            int levels = 0;
            while (node != null)
            {
                if (node is BoxStartNode)
                {
                    indention += "    ";
                    levels++;
                }

                if (node is BoxEndNode && levels == 0)
                {
                    break;
                }

                string str = string.Empty;

                if (node.Value is TableRowLayoutBox)
                {
                    if (((TableRowLayoutBox)node.Value).IsSlice)
                    {
                        str = "SLICE";
                    }
                }

                builder.Append(indention + " " + node.GetType().Name + " " + node.Value.ToString()
                    + " " + node.Value.ChildIndex + "[" + node.Value.GetHashCode() + "] ADE[" + node.Value.AssociatedDocumentElement.GetHashCode() + "] "
                    + node.Value.AssociatedDocumentElement.ChildIndex +  str + "\r\n");

                if (node is BoxEndNode)
                {
                    levels--;
                    indention = indention.Remove(0, 4);
                }

                node = node.Next;
            }

            return builder.ToString();
        }

        /// <summary>
        /// A leaf's next sibling is the next node; a container's is the node after its end node.
        /// This yields null when that node is an end node, meaning the parent closes, and an end
        /// node passed in has no sibling.
        /// </summary>
        private static BoxNode GetNextSibling(BoxNode boxNode)
        {
            if (boxNode is BoxEndNode)
            {
                return null;
            }

            BoxNode possibleNextSibling = null;
            if (boxNode is BoxStartNode)
            {
                possibleNextSibling = (BoxNode)((BoxStartNode)boxNode).End.Next;
            }
            else
            {
                possibleNextSibling = (BoxNode)boxNode.Next;
            }

            if (possibleNextSibling is BoxEndNode)
            {
                return null;
            }

            return possibleNextSibling;
        }

        /// <summary>
        /// For a container, only an end node directly before its start counts, and the result is
        /// that sibling's start node. For a leaf, the result is the preceding node unless that is a
        /// start node, meaning the parent opens. A leaf after a container therefore gets the
        /// container's end node back.
        /// </summary>
        private static BoxNode GetPreviousSibling(BoxNode boxNode)
        {
            if (boxNode is BoxEndNode)
            {
                return null;
            }

            BoxNode possiblePreviousSibling = null;
            if (boxNode is BoxStartNode)
            {
                if (boxNode.Previous == null)
                {
                    return null;
                }

                BoxEndNode previousNode = boxNode.Previous as BoxEndNode;
                if (previousNode == null)
                {
                    return null;
                }

                return previousNode.Start;
            }

            possiblePreviousSibling = (BoxNode)boxNode.Previous;

            if (possiblePreviousSibling is BoxStartNode)
            {
                return null;
            }

            return possiblePreviousSibling;
        }

        private static bool HasChildren(BoxStartNode boxStartNode)
        {
            // An empty container has its end node directly after its start node.
            return boxStartNode.Next != boxStartNode.End;
        }

        private static int GetChildrenCount(BoxStartNode boxStartNode)
        {
            if (!HasChildren(boxStartNode))
            {
                return 0;
            }

            int count = 0;

            BoxNode currentNode = GetFirstChild(boxStartNode);
            while (currentNode != null)
            {
                count++;
                currentNode = GetNextSibling(currentNode);
            }

            return count;
        }

        private static BoxNode GetFirstChild(BoxStartNode boxStartNode)
        {
            if (!HasChildren(boxStartNode))
            {
                return null;
            }

            BoxNode firstChild = (BoxNode)boxStartNode.Next;

            return firstChild;
        }

        private static BoxNode GetLastChild(BoxStartNode startBoxNode)
        {
            if (!HasChildren(startBoxNode))
            {
                return null;
            }

            BoxNode lastChild = (BoxNode)startBoxNode.End.Previous;
            if (lastChild is BoxEndNode)
            {
                lastChild = ((BoxEndNode)lastChild).Start;
            }

            return lastChild;
        }

        /// <summary>
        /// Splits a row whose table cells are sometimes shown by two consecutive cell boxes. The
        /// second box of each such cell moves into a new row inserted after this one, and the
        /// method returns whether that new row was kept. hasOnlyRowSpannedCells reports whether
        /// only row-spanned cells were carried. VerifyRowBoxes runs in finally on every exit.
        /// </summary>
        internal bool SplitTableRowToBoxes(TableRowLayoutBox tableRow, bool includeOnlyRowSpannedCells, out bool hasOnlyRowSpannedCells)
        {
            try
            {
                TableCell currentCell = null;
                bool noCellBoxesFound = true;
                List<TableCellLayoutBox> cellBoxesToSplit = new List<TableCellLayoutBox>();
                hasOnlyRowSpannedCells = true;

                // In this first pass, two consecutive boxes of one table cell add the second box
                // to the list and reset the pairing. A single box followed by another cell adds a
                // null entry. includeOnlyRowSpannedCells stays true only while each paired cell
                // spans rows or its second box is empty.
                foreach (TableCellLayoutBox cellBox in tableRow.ChildLayoutBoxes)
                {
                    if (cellBox.AssociatedTableCell == currentCell)
                    {
                        cellBoxesToSplit.Add(cellBox);
                        includeOnlyRowSpannedCells &= currentCell.HasRowSpan || !cellBox.ChildLayoutBoxes.HasChildren;
                        hasOnlyRowSpannedCells &= cellBox.AssociatedTableCell.HasRowSpan;
                        noCellBoxesFound = false;
                        currentCell = null;
                        continue;
                    }

                    if (currentCell != null)
                    {
                        cellBoxesToSplit.Add(null);
                    }

                    currentCell = cellBox.AssociatedTableCell;
                }

                // Without any pair nothing is split; the row is left unchanged and false is
                // returned.
                if (noCellBoxesFound)
                {
                    hasOnlyRowSpannedCells = false;
                    return false;
                }

                hasOnlyRowSpannedCells = hasOnlyRowSpannedCells | includeOnlyRowSpannedCells;

                // The new row is created from the old one and inserted right after it before any
                // cell moves.
                TableRowLayoutBox newRow = (TableRowLayoutBox)tableRow.CreateLayoutElement();
                AddContainerSiblingAfter(tableRow, newRow);
                int index = 0;
                // In the second pass, by position, a null entry gets a fresh empty cell box unless
                // only row-spanned cells are carried. An entry without a row span is unlinked and
                // removed when only row-spanned cells are wanted. Any other entry moves into the
                // new row with its content.
                foreach (TableCellLayoutBox cellBox in tableRow.ChildLayoutBoxes)
                {
                    TableCellLayoutBox newCellBox = index < cellBoxesToSplit.Count ? cellBoxesToSplit[index] : null;

                    if (newCellBox == null)
                    {
                        if (!hasOnlyRowSpannedCells && !includeOnlyRowSpannedCells)
                        {
                            AddContainerChildBefore(newRow, (LayoutBox)cellBox.CreateLayoutElement());
                        }
                    }
                    else if (includeOnlyRowSpannedCells && !((TableCell)newCellBox.AssociatedDocumentElement).HasRowSpan)
                    {
                        newCellBox.Unlink();
                        RemoveChild(newCellBox);
                    }
                    else
                    {
                        MoveContainerChild(newRow, newCellBox);
                    }

                    index++;
                }

                // If no cell box ended up in the new row, it is removed again and the method
                // reports no split.
                if (!HasChildren(newRow))
                {
                    RemoveChild(newRow);
                    hasOnlyRowSpannedCells = false;
                    return false;
                }

                // Each new cell box is flow-linked after the old box of the same table cell. Both
                // rows are walked in order, and old boxes whose cell has no counterpart are
                // skipped. The new row is then linked after the old one.
                TableCellLayoutBox currentCellBox = (TableCellLayoutBox)GetFirstChild(tableRow);
                TableCellLayoutBox newCellBox2 = (TableCellLayoutBox)GetFirstChild(newRow);
                while (currentCellBox != null && newCellBox2 != null)
                {
                    if (currentCellBox.AssociatedTableCell != newCellBox2.AssociatedTableCell)
                    {
                        currentCellBox = (TableCellLayoutBox)GetNextSibling(currentCellBox);
                        continue;
                    }

                    newCellBox2.LinkAfter(currentCellBox);
                    currentCellBox = (TableCellLayoutBox)GetNextSibling(currentCellBox);
                    newCellBox2 = (TableCellLayoutBox)GetNextSibling(newCellBox2);
                }

                newRow.LinkAfter(tableRow);
                return true;
            }
            finally
            {
                tableRow.VerifyRowBoxes();
            }
        }

        /// <summary>
        /// For each table cell present in both rows, the second row's box content moves into the
        /// first row's box, which absorbs it; first-row boxes without a match are skipped.
        /// VerifyRowBoxes runs on the first row on every exit.
        /// </summary>
        public void MergeTableRowBoxes(TableRowLayoutBox firstRow, TableRowLayoutBox secondRow)
        {
            try
            {
                TableCellLayoutBox firstCell = (TableCellLayoutBox)firstRow.ChildLayoutBoxes.First;
                TableCellLayoutBox secondCell = (TableCellLayoutBox)secondRow.ChildLayoutBoxes.First;
                LayoutBox mergedCell = null;

                while (firstCell != null && secondCell != null)
                {
                    if (firstCell.AssociatedTableCell != secondCell.AssociatedTableCell)
                    {
                        firstCell = (TableCellLayoutBox)GetNextSibling(firstCell);
                        continue;
                    }

                    this.MoveBoxContent(secondCell, firstCell);

                    mergedCell = secondCell;
                    mergedCell.MergedWithBox = firstCell;
                    secondCell.Unlink();

                    firstCell = (TableCellLayoutBox)GetNextSibling(firstCell);
                    secondCell = (TableCellLayoutBox)GetNextSibling(secondCell);

                    RemoveChild(mergedCell);
                }

                secondRow.Unlink();

                // Closing the second row's start node onto its end node cuts out any cell boxes
                // still inside, so RemoveChild sees an empty container and removes only its two
                // nodes.
                BoxStartNode startNode = (BoxStartNode)secondRow.Node;
                BoxEndNode endNode = startNode.End;
                startNode.Next = endNode;
                endNode.Previous = startNode;
                secondRow.MergedWithBox = firstRow;
                this.RemoveChild(secondRow);
                firstRow.InvalidateMeasure();
                firstRow.InvalidateArrange();
            }
            finally
            {
                firstRow.VerifyRowBoxes();
            }
        }

        /// <summary>
        /// Does nothing when fromBox is empty. Otherwise it moves all of fromBox's children, as one
        /// range, to the end of toBox's children, and closes fromBox onto its own end node. toBox's
        /// previous last child is read before the move and then merged with the moved boxes that
        /// follow it, so continuing containers are joined.
        /// </summary>
        internal void MoveBoxContent(LayoutBox fromBox, LayoutBox toBox)
        {
            if (!HasChildren(fromBox))
            {
                return;
            }

            LayoutBox lastChild = GetLastChild(toBox);

            BoxStartNode endRowNode = (BoxStartNode)toBox.Node;
            BoxEndNode endRowNodeEnd = endRowNode.End;

            BoxStartNode newRowNode = (BoxStartNode)fromBox.Node;
            BoxEndNode newRowNodeEnd = newRowNode.End;

            this.boxCollection.AddRangeBefore(endRowNodeEnd, newRowNode.Next, newRowNodeEnd.Previous);
            newRowNode.Next = newRowNodeEnd;
            newRowNodeEnd.Previous = newRowNode;

            toBox.InvalidateMeasureUpToTheRoot();
            toBox.InvalidateArrangeUpToTheRoot();

            fromBox.MergedWithBox = toBox;

            if(lastChild != null)
            {
                this.MergeContainers(lastChild);
            }
        }

        /// <summary>
        /// Splices the child's start-to-end range out by linking its neighbours directly, with no
        /// notifications and no change to the nodes inside, then appends it to toBox. The child
        /// must be a container with a node on each side.
        /// </summary>
        private void MoveContainerChild(LayoutBox toBox, LayoutBox childBox)
        {
            BoxStartNode startNode = (BoxStartNode)childBox.Node;
            BoxEndNode endNode = startNode.End;
            startNode.Previous.Next = endNode.Next;
            endNode.Next.Previous = startNode.Previous;
            this.AddContainerChildBefore(toBox, childBox);
        }

        /// <summary>
        /// Cuts the row's range out of the list in the same way as Detach.
        /// </summary>
        internal void DetachTableRowBox(TableRowLayoutBox rowBox)
        {
            rowBox.GetRootDocument();
            BoxStartNode startNode = (BoxStartNode)rowBox.Node;

            startNode.Previous.Next = startNode.End.Next;
            startNode.End.Next.Previous = startNode.Previous;

            startNode.Previous = null;
            startNode.End.Next = null;
        }

        /// <summary>
        /// Cuts a container's range out of the list by linking its neighbours, and clears the outer
        /// links of its start and end nodes, leaving a standalone chain from start to end. Both
        /// neighbours must exist.
        /// </summary>
        internal static void Detach(LayoutBox boxToDetach)
        {
            BoxStartNode startNode = (BoxStartNode)boxToDetach.Node;

            startNode.Previous.Next = startNode.End.Next;
            startNode.End.Next.Previous = startNode.Previous;

            startNode.Previous = null;
            startNode.End.Next = null;
        }

        /// <summary>
        /// Each collection creates at most one such object, on first request.
        /// </summary>
        internal LeafLayoutBoxEmptyLayoutElementCollection GetEmptyChildrenCollection()
        {
            if (leafLayoutBoxEmptyChildrenCollection == null)
            {
                leafLayoutBoxEmptyChildrenCollection = new LeafLayoutBoxEmptyLayoutElementCollection(this);
            }

            return leafLayoutBoxEmptyChildrenCollection;
        }
    }
}
