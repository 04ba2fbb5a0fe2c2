/*
 * Forms the abstract base of the document layout tree. Each box is tied to a DocumentElement and
 * lives in a DocumentStructureCollection. A leaf box gets the collection's empty children
 * collection, and every other box owns its own child collection. Measure and arrange invalidation
 * is pushed up the Parent chain. The Parent getter repairs links to removed parents by following
 * MergedWithBox. CreateNewFragment splits the enclosing containers listed on the collection's
 * enumeration stack, and MergeWithNext joins boxes back together. An attached RadProperty maps UI
 * elements back to their layout box.
 */
using System;
using System.Collections.Generic;

using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinControls.RichTextEditor.UI;
using System.Windows;
using Telerik.WinControls;
using System.ComponentModel;
using Telerik.WinForms.Documents.DocumentStructure;

namespace Telerik.WinForms.Documents
{
	namespace Layout
	{
		#region LayoutBox
		public abstract class LayoutBox : LayoutElement
		{
            /// <summary>
            /// This attached property lets a UIElement carry a reference to the layout box it was
            /// created for. GetAssociatedLayoutBox and SetAssociatedLayoutBox read and write it.
            /// </summary>
            public static readonly RadProperty AssociatedLayoutBoxProperty =
    RadProperty.RegisterAttached("AssociatedLayoutBox", typeof(LayoutBox), typeof(LayoutBox),
    new RadPropertyMetadata(null));

            public static LayoutBox GetAssociatedLayoutBox(UIElement element)
            {
                return (LayoutBox)element.GetValue(AssociatedLayoutBoxProperty);
            }

            public static void SetAssociatedLayoutBox(UIElement element, LayoutBox uiElementProvider)
            {
                element.SetValue(AssociatedLayoutBoxProperty, uiElementProvider);
            }

            private bool areLayoutBoxesCreatedFromContent = false;
            /// <summary>
            /// GetBoxDesiredGrow returns this value by default, so it feeds the height sum in
            /// CanGrowVertically.
            /// </summary>
            protected float currentY;
            private readonly bool isFragment;
            DocumentElement associatedDocumentElement;
            LayoutElementCollection childLayoutBoxes;

            internal virtual bool UsesRecycling
            {
                get { return true; }
            }

            internal virtual bool IsLeafLayoutBox
            {
                get { return false; }
            }

            public abstract LayoutElement CreateLayoutElement();

            public event EventHandler ElementStructureChanging;

            public event EventHandler ElementStructureChanged;

            public bool IsRemoved { get; internal set; }

            internal bool AreLayoutBoxesCreatedFromContent
            {
                get { return this.areLayoutBoxesCreatedFromContent; }
                set { this.areLayoutBoxesCreatedFromContent = value; }
            }

            internal void CallOnElementStructureChanging()
            {
                this.OnElementStructureChanging();
            }

            /// <summary>
            /// IsRemoved is set before the event is raised, so handlers already see the box's new
            /// removal state.
            /// </summary>
            internal void CallOnElementStructureChanged(bool isRemoved)
            {
                this.IsRemoved = isRemoved;
                this.OnElementStructureChanged();
            }

            protected virtual void OnElementStructureChanging()
            {
                if (this.ElementStructureChanging != null)
                    this.ElementStructureChanging(this, EventArgs.Empty);
            }

            protected virtual void OnElementStructureChanged()
            {
                if (this.ElementStructureChanged != null)
                    this.ElementStructureChanged(this, EventArgs.Empty);
            }

            public bool IsFragment
            {
                get
                {
                    return this.isFragment;
                }
            }

            /// <summary>
            /// Assigning the same element does nothing. A new element invalidates measure and
            /// arrange up to the root only while the box has a parent, and then it runs the
            /// subclass hook.
            /// </summary>
            public DocumentElement AssociatedDocumentElement
            {
                get
                {
                    return this.associatedDocumentElement;
                }
                internal set
                {
                    if (this.associatedDocumentElement != value)
                    {
                        this.associatedDocumentElement = value;
                        this.OnAssociateDocumentElementChangedCore();
                    }
                   
                }
            }     
     
            private void OnAssociateDocumentElementChangedCore()
            {
                if (this.Parent != null)
                {
                    this.InvalidateMeasureUpToTheRoot();
                    this.InvalidateArrangeUpToTheRoot();
                }
                this.OnAssociateDocumentElementChanged();
            }

            protected virtual void OnAssociateDocumentElementChanged()
            {

            }
            /// <summary>
            /// The child collection is created lazily: when the field is still null,
            /// EnsureChildrenCreated is called before the field is returned.
            /// </summary>
            public LayoutElementCollection ChildLayoutBoxes
            {
                get
                {
                    if (this.childLayoutBoxes == null)
                    {
                        this.EnsureChildrenCreated();
                    }
                    return this.childLayoutBoxes;
                }
            }

            /// <summary>
            /// Leaf boxes share the collection's empty children collection, while other boxes get a
            /// new LayoutElementCollection owned by this box. The result is stored as
            /// ChildLayoutBoxes as well as returned.
            /// </summary>
            protected override ILinkedListCollection<LayoutElement> CreateChildrenCollection(DocumentStructureCollection collection)
            {
                if (this.IsLeafLayoutBox)
                {
                    this.childLayoutBoxes = collection.GetEmptyChildrenCollection();
                }
                else
                {
                    this.childLayoutBoxes = new LayoutElementCollection(collection, this);
                }
                return this.childLayoutBoxes;
            }  


            protected virtual bool CanCreateLayoutBoxesFromContent
            {
                get 
                {
                    return false;
                }
            }
            public virtual bool HasVisualRepresentation
            {
                get
                {
                    return true;
                }
            }

         
            public virtual bool IsFormattingSymbol
            {
                get
                {
                    return false;
                }
            }

            public virtual bool BoundsChildBoxes
            {
                get
                {
                    return true;
                }
            }

            /// <summary>
            /// One element can be laid out as several boxes, such as fragments, and only the one
            /// recorded as the element's FirstLayoutBox counts as first.
            /// </summary>
            public bool IsFirstBox
            {
                get
                {
                    return this == this.AssociatedDocumentElement.FirstLayoutBox;
                }
            }
          
            /// <summary>
            /// A box is last unless the next sibling on the same level belongs to the same document
            /// element.
            /// </summary>
            public virtual bool IsLastBox
            {
                get
                {
                    LayoutBox nextSibling = DocumentStructureCollection.GetNextSiblingForDocumentElementOnSameLevel(this);

                    if (nextSibling != null && nextSibling.AssociatedDocumentElement == this.AssociatedDocumentElement)
                    {
                        return false;
                    }
                    return true;
                }
            }

            /// <summary>
            /// Parent must not be null here, and the same holds for IsLastChild.
            /// </summary>
            public bool IsFirstChild
            {
                get
                {
                    return this.Parent.ChildLayoutBoxes.First == this;
                }
            }

            public bool IsLastChild
            {
                get
                {
                    return this.Parent.ChildLayoutBoxes.Last == this;
                }
            }

            public virtual bool IsValidPosition
            {
                get { return true; }
            }

			internal LayoutBox MergedWithBox { get; set; }

			/// <summary>
			/// When the root's measure is valid, the cached Parent is trusted; otherwise the parent
			/// is looked up from the structure collection.
			/// </summary>
			internal LayoutBox ValidParent
			{
				get
				{
					DocumentLayoutBox root = this.DocumentCollection.GetRootBox();

					if (root.IsMeasureValid)
					{
						return this.Parent;
					}

                    return DocumentStructureCollection.GetParent(this);
				}
			}

			/// <summary>
			/// A removed parent is replaced by following MergedWithBox. For example, if the stored
			/// parent P is removed, P merged into Q, Q is removed and Q merged into R, the loop
			/// stops at Q and takes one more step to R. The loop passes over at most three removed
			/// boxes, and if the final step finds no merge target, the collection decides the
			/// parent. The result is stored with SetParent.
			/// </summary>
			public LayoutBox Parent
			{
				get
				{
					LayoutBox result = (LayoutBox)base.Parent;

					if (result != null && result.IsRemoved)
					{
						int i = 0;
						while (result.MergedWithBox != null && result.MergedWithBox.IsRemoved && i < 3)
						{
							result = result.MergedWithBox;
							i++;
						}

						result = result.MergedWithBox;

						if (result == null)
						{
							result = DocumentStructureCollection.GetParent(this);
						}

						this.SetParent(result);
					}
					return result;
				}
			}

            public BoxNode Node { get; set; }

            public int ChildIndex { get; internal set; }

            public RectangleF BoundingRectangle
            {
                get { return this.ControlBoundingRectangle; }
            }

            public LayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection, bool isFragment)
				: base(collection)
			{
				this.associatedDocumentElement = associatedDocumentElement;
				this.isFragment = isFragment;
            }

            public LayoutBox(DocumentElement associatedDocumentElement, DocumentStructureCollection collection)
                : this(associatedDocumentElement, collection, false)
			{
			}

			public LayoutBox(DocumentElement associatedDocumentElement)
				: this(associatedDocumentElement, null)
			{
			}

            

            public override string ToString()
            {
                return GetType().Name;
            }

            private bool IsValidParent()
            {
                return true;
            }

            private bool IsValidPathUpToTheRoot()
            {
                LayoutBox box = this;
                while (box != null)
                {
                    if (!box.IsValidParent())
                    {
                        return false;
                    }
                    box = box.Parent;
                }
                return true;
            }

            /// <summary>
            /// Removed boxes are skipped but the walk goes on through their Parent. Span boxes also
            /// drop their cached text measure, so their text is measured again.
            /// </summary>
            public void InvalidateMeasureUpToTheRoot()
            {
                LayoutBox box = this;
                while (box != null)
                {
                    if (!box.IsRemoved)
                    {
                        if (box is SpanLayoutBox)
                        {
                            (box as SpanLayoutBox).InvalidateTextMeasure();
                        }
                        box.InvalidateMeasure();
                       
                    }
                    box = box.Parent;
                }
            }

            public void InvalidateMeasureUpToTheRootStable()
            {
            }

            /// <summary>
            /// Like the measure walk, this skips removed boxes but still climbs through them.
            /// </summary>
            public void InvalidateArrangeUpToTheRoot()
            {
                LayoutBox box = this;
                while (box != null)
                {
                    if (!box.IsRemoved)
                    {
                        box.InvalidateArrange();
                    }
                    box = box.Parent;
                }
            }

       

            /// <summary>
            /// This starts at the parent, so the box itself stays valid, and arrange is not
            /// invalidated.
            /// </summary>
            public void InvalidateLayoutAfterEdit()
            {
                LayoutBox box = this.Parent;
                while (box != null)
                {
                    if (!box.IsRemoved)
                    {
                        box.InvalidateMeasure();
                    }
                    box = box.Parent;
                }
            }

            public void ValidateChild(LayoutBox child)
            {

            }

            /// <summary>
            /// This returns null when the structure collection has no root box yet.
            /// </summary>
            public RadDocument GetRootDocument()
            {
                DocumentLayoutBox root = this.DocumentCollection.GetRootBox();

                if (root == null)
                {
                    return null;
                }

                return root.AssociatedDocument;
            }

            /// <summary>
            /// The section box this box lies in (itself when it is one); null outside a section.
            /// </summary>
            public SectionLayoutBox GetCurrentSectionBox()
            {
                LayoutBox box = this;
                while (box != null && !(box is SectionLayoutBox))
                {
                    box = box.Parent;
                }

                return (SectionLayoutBox)box;
            }

            /// <summary>
            /// Top containers must override this, or any CanGrowVertically call that reaches them
            /// throws.
            /// </summary>
            protected virtual bool? CanGrowVerticallyOverride(float desiredHeight)
            {
                throw new NotSupportedException();
            }

            /// <summary>
            /// Walks the enumeration stack, adding each box's desired grow to the height until it
            /// meets the first top container, which then decides. For example, a height of 10 with
            /// two boxes whose currentY is 5 and 7 asks the container about 22. If there is no top
            /// container, growth is allowed.
            /// </summary>
            protected bool? CanGrowVertically(float desiredHeight)
            {
                LayoutBox layoutContainerBox = null;
                foreach (var box in this.DocumentCollection.EnumerationStack)
                {
                    if (box.IsTopContainer)
                    {
                        layoutContainerBox = box;
                        break;
                    }

                    desiredHeight += box.GetBoxDesiredGrow();
                }

                if (layoutContainerBox == null)
                {
                    return true;
                }

                return layoutContainerBox.CanGrowVerticallyOverride(desiredHeight);
            }

            /// <summary>
            /// By default, a box's desired grow is its current vertical offset.
            /// </summary>
            protected virtual float GetBoxDesiredGrow()
            {
                return this.currentY;
            }

            /// <summary>
            /// Climbs the enumeration stack until it reaches the document or a table row. At each
            /// level it creates a new box and hands the old box, the current split point and the
            /// new box to SplitContainer. The new box then becomes the split point for the next
            /// enclosing level.
            /// </summary>
            public virtual void CreateNewFragment(LayoutBox currentLineStartNode)
            {
                LayoutBox new_fragment = currentLineStartNode;
                foreach (LayoutBox box in this.DocumentCollection.EnumerationStack)
                {
                    if (box is DocumentLayoutBox || box is TableRowLayoutBox)
                    {
                        break;
                    }

                    LayoutBox newBox = (LayoutBox)box.CreateLayoutElement();   
                    this.DocumentCollection.SplitContainer(box, new_fragment, newBox);

                    new_fragment = newBox;

                    // If the split left the old box without children, the new box takes its place.
                    // A table cell is relinked, keeps its element's FirstLayoutBox, and is
                    // invalidated. Its moved children are then reparented, and the old box is
                    // removed.
                    if (!box.ChildLayoutBoxes.HasChildren && currentLineStartNode != null)
                    {
                        if (box is TableCellLayoutBox)
                        {
                            TableCellLayoutBox cell = box as TableCellLayoutBox;
                            TableCellLayoutBox newCell = newBox as TableCellLayoutBox;

                            newCell.LinkAfter(cell);
                            cell.Unlink();

                            if (cell.IsFirstBox)
                            {
                                newCell.AssociatedDocumentElement.FirstLayoutBox = newCell;
                            }

                            newCell.InvalidateMeasure();
                        }
                        foreach (var child in newBox.ChildLayoutBoxes)
                        {
                            child.SetParent(newBox);
                        }
                        this.DocumentCollection.RemoveChild(box);
                    }
                }
            }

            /// <summary>
			/// Merge destination (first) box with the source (parameter)
			/// </summary>
			public virtual void MergeWithNext(LayoutBox nextSpanBox)
			{
                // Each of the next box's children is appended to this box. The next box itself is
                // not removed here, and only arrange is invalidated, not measure.
                IEnumerator<LayoutBox> enumerator = nextSpanBox.ChildLayoutBoxes.GetEnumerator();
                while (enumerator.MoveNext())
                {
                    LayoutBox box = enumerator.Current;
                    this.ChildLayoutBoxes.Add(box);
                }
                this.InvalidateArrange();
			}


			/// <summary>
			/// Two boxes can merge only when they are fragments of the same document element.
			/// </summary>
			internal virtual bool ShouldMerge(LayoutBox nextLayoutBox)
			{
				return this.AssociatedDocumentElement == nextLayoutBox.AssociatedDocumentElement;
			}

            public virtual bool IsContainerBox
            {
                get
                {
                    return true;
                }
            }

            public virtual PositionHandler GetPositionHandler()
            {
                return new ContainerPositionHandler(this);
            }

            #region Debug info
            /// <summary>
            /// Checks for consistency errors by the document
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Never)]
            public void VerifyDocumentCollectionStructure()
            {
                this.VerifyDocumentCollectionStructure(throwException: false);
            }

            /// <summary>
            /// Checks for consistency errors by the document
            /// </summary>
            [EditorBrowsable(EditorBrowsableState.Never)]
            public void VerifyDocumentCollectionStructure(bool throwException)
            {
                this.DocumentCollection.VerifyCollectionStructure(throwException);
            }

            #endregion


            /// <summary>
            /// Steps start forward and end backward in turn and returns true when they meet. For
            /// siblings A, B, C, D with start A and end D: start becomes B, end becomes C, and then
            /// start becomes C, so the result is true. With start D and end A, start runs to null,
            /// so the result is false.
            /// </summary>
            internal static bool CheckIfStartIsBeforeEnd(LayoutBox start, LayoutBox end)
            {
                if (start == end)
                {
                    return true;
                }

                bool isEnd = true;
                do
                {
                    start = DocumentStructureCollection.GetNextSibling(start);
                    isEnd = start == end;
                    if (isEnd || start == null)
                    {
                        break;
                    }
                    end = DocumentStructureCollection.GetPreviousSibling(end);
                    isEnd = start == end;
                } while (!isEnd && end != null);

                return isEnd;
            }

            /// <summary>
            /// The associated element is also told, so AssociatedDocumentElement must not be null
            /// when measure is invalidated.
            /// </summary>
            public override void InvalidateMeasure()
            {
                base.InvalidateMeasure();
                this.AssociatedDocumentElement.OnInvalidateMeasure();
            }
        }
		#endregion
	}
}
