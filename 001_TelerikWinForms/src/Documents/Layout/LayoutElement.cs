namespace Telerik.WinForms.Documents.Layout
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Threading;

    using Telerik.WinControls;
    using Telerik.WinForms.Documents.Utils;
    using Telerik.WinForms.Documents.DocumentStructure;
    using Telerik.WinForms.Documents.Model;
    using ContentAlignment = System.Drawing.ContentAlignment;
    using MatrixOrder = System.Drawing.Drawing2D.MatrixOrder;

    #region LayoutElement
    /// <summary>
    /// Represents a layout element, which can represent a document in the layout or sub-object of it.
    /// </summary>
    public abstract class LayoutElement
        : RadObject
    {
        #region Private fields

        private LayoutElement parent;
        private ILinkedListCollection<LayoutElement> children;
        private byte treeLevel;
        private SizeF size;

        #endregion

        #region Measure fields

        /// <summary>
        /// The available size specified during the last call to <see cref="Measure"/>. This is the 
        /// "cache key" for measurements.
        /// </summary>
        private Model.SizeF _previousAvailableSize = new Model.SizeF(0f,0f);

        #endregion Measure fields

        #region Arrange fields

        /// <summary>
        /// The final size and position specified during the last call to <see cref="Arrange"/>. This is the
        /// "cache key" for arrangements.
        /// </summary>
        private Model.RectangleF _finalRect = new Model.RectangleF(0f,0f,0f,0f);

        #endregion Arrange fields

        #region Layout parameters

        /// <summary>
        /// This class is a wrapper class for the Size structure.
        /// The size returned GetSize comes from UnclippedDesiredSize member that is an instance of class SizeBox.
        /// This is the only place where a member is an instance of that class and it's declared inside LayoutElement
        /// because the internals of the class need to be aware of what happens in LayoutElement.
        /// </summary>
        private SizeBox UnclippedDesiredSize = null;

        /// <summary>
        /// The desired size specified during the last call to <see cref="Measure"/>.
        /// </summary>
        private SizeF desiredSize;

        /// <summary>
        /// The offset from the parent top-left corner.
        /// 0, 0 means that this layout box top-left corner coincides with the parent's layout box top-left corner.
        /// </summary>
        private PointF layoutOffset = new PointF();

        /// <summary>
        /// Represents the object that stores the <see cref="RadMatrix"/> obtained during a transform for this element.
        /// </summary>
        private LayoutTransformData layoutTransformDataField;

        /// <summary>
        /// Stores the bounding rectangle size for which cached result is valid.
        /// </summary>
        private SizeF sizeForBoundingRectangleCache;

        /// <summary>
        /// Stores the total transform for which cached result is valid.
        /// </summary>
        private RadMatrix totalTransformForBoundingRectangleCache;

        /// <summary>
        /// The cached value of the bounding rectangle.
        /// </summary>
        private RectangleF boundingRectangleCache;

        #endregion

        #region Helper classes

        /// <summary>
        /// A small internal class that stores RadMatrix required to undo a layout transform if it was applied to this element.
        /// If this class is not created and the instance of it is not created this marks that no transform was applied.
        /// </summary>
        private class LayoutTransformData
        {
            /// <summary>
            /// Stores the matrix obtained during the transform.
            /// </summary>
            internal RadMatrix transform;

            /// <summary>
            /// Stores the desired size of this element before this transform was applied. The DesiredSize of this container will be changed
            /// after the transform is applied and the initial value is needed for subsequent measure and arrange operations.
            /// </summary>
            internal SizeF UntransformedDS;

            /// <summary>
            /// This is a snapshot of a transform that we have most recently applied to this object. Needed to undo itself.
            /// </summary>
            internal void CreateTransformSnapshot(RadMatrix sourceTransform)
            {
                // The snapshot is what later measure and arrange passes read through
                // layoutTransformDataField, so it has to be refreshed on every measure while a
                // non-identity transform is present.
                this.transform = sourceTransform;
            }
        }

        /// <summary>
        /// A private class that wraps <see cref="SizeF"/> and makes it possible to assign it null, storing a reference to null,
        /// i.e. unsetting it. 
        /// This is used in exchange for <see cref="Nullable&lt;Size&gt;"/>, which, due to boxing semantics,
        /// could not be set using object-level assignment.
        /// 
        /// VerifyAccess is not needed for this class because it is a private nested class
        /// that is accessed by itself only and appropriate VerifyAccess calls are invoked in LayoutElement
        /// </summary>
        private class SizeBox
        {
            #region Members

            /// <summary>
            /// Height of SetBox must be positive
            /// </summary>
            private float height;

            /// <summary>
            /// Width of SetBox must be positive
            /// </summary>
            private float width;

            #endregion

            #region Properties

            /// <summary>
            /// The height
            /// </summary>
            internal float Height
            {
                get { return this.height; }
                set
                {
                    // Same non-negative rule as the constructor, so a box that is updated in place
                    // in MeasureCore keeps the invariant it had when it was built.
                    if (value < 0.0)
                    {
                        throw new System.ArgumentException("Width and Height cannot be Negative");
                    }
                    this.height = value;
                }
            }

            /// <summary>
            /// The width
            /// </summary>
            internal float Width
            {
                get { return this.width; }
                set
                {
                    if (value < 0.0)
                    {
                        throw new System.ArgumentException("Width and Height cannot be Negative");
                    }
                    this.width = value;
                }
            }

            #endregion
            #region Constructors

            internal SizeBox(SizeF size)
                : this(size.Width, size.Height)
            {
            }

            internal SizeBox(float width, float height)
            {
                // NaN passes this check because every comparison with NaN is false, so only finite
                // or infinite non-negative values and NaN reach the fields.
                if (width < 0.0 || height < 0.0)
                {
                    throw new System.ArgumentException("Width and Height cannot be Negative");
                }
                this.width = width;
                this.height = height;
            }

            #endregion
        }

        #endregion

        /// <summary>
        /// Gets the parent layout element.
        /// </summary>
        public LayoutElement Parent 
        {
            get
            {
                return this.parent;
            }
        }

        /// <summary>
        /// Gets the offset from the parent top left corner.
        /// </summary>
        /// <value>
        /// Returns {0, 0} the top left corner of this element coincides with the top left corner of its parent.
        /// </value>
        public PointF LayoutOffset
        {
            get
            {
                return this.layoutOffset;
            }
        }

        /// <summary>
        /// Specifies if this element is on the top of the document element tree.
        /// </summary>
        /// <value>Returns true for <see cref="DocumentLayoutBox"/>, otherwise false.</value>
        public virtual bool IsTopContainer
        {
            get
            {
                return false;
            }
        }

        internal DocumentStructureCollection DocumentCollection
        {
            get;
            set;
        }

        /// <summary>
        /// This element rectangle without consideration of the transformation.
        /// </summary>
        /// <value>The layout box location with respect to its parent and its dimensions.</value>
        public RectangleF LocalBoundingRectangle
        {
            get
            {
                return new RectangleF(this.layoutOffset, this.size);
            }
        }

        /// <summary>
        /// The bounding rectangle of this element in the control coordinates. The transformation is taken into consideration.
        /// </summary>
        /// <value>The
        /// rectangle in the control coordinates.</value>
        public virtual RectangleF ControlBoundingRectangle
        {
            get
            {
                SizeF sizeCurrentValue = this.Size;
                RadMatrix totalTransformCurrentValue = this.TotalTransform;

                // The bounding rectangle is recomputed only when the size or the combined
                // transform differs from the pair it was last computed for. Any change to the
                // offset of this element or of an ancestor alters TotalTransform and so refreshes
                // the cache.
                if (sizeCurrentValue != sizeForBoundingRectangleCache ||
                    totalTransformCurrentValue != totalTransformForBoundingRectangleCache)
                {
                    sizeForBoundingRectangleCache = sizeCurrentValue;
                    totalTransformForBoundingRectangleCache = totalTransformCurrentValue;

                    // The rectangle starts at the origin in this element's own space. Its offset
                    // comes in through the DX/DY of TotalTransform, so it must not be added a
                    // second time here.
                    boundingRectangleCache = TelerikHelper.GetBoundingRect(
                        new RectangleF(PointF.Empty, sizeCurrentValue),
                        totalTransformCurrentValue);
                }

                return boundingRectangleCache;
            }
        }

        /// <summary>
        /// The rectangle in the control coordinates clipped by the bounding 
        /// rectangles of all of this element ancestors if ClipChildren() for 
        /// each ancestor is true
        /// </summary>
        public virtual RectangleF ClippedControlBoundingRectangle
        {
            get
            {
                if (this.parent == null)
                {
                    return this.ControlBoundingRectangle;
                }

                // Clipping starts at the parent, never at this element itself, so an element with
                // ClipChildren set is not clipped by its own bounds.
                return this.parent.GetClippedChildRectangle(this.ControlBoundingRectangle);
            }
        }

        /// <summary>
        /// Clip rectangle by the bounding rectangles of all of this element ancestors (for which ClipChildren() returns true)
        /// </summary>
        /// <param name="childRect"> The rectangles to clip</param>
        /// <returns>Recieves the rectangle without the unclipped parts</returns>
        private RectangleF GetClippedChildRectangle(RectangleF childRect)
        {
            // Each ancestor intersects the rectangle only with its own control bounds. Ancestors
            // whose ClipChildren is false pass the rectangle up unchanged. If the rectangles do
            // not overlap, Intersect leaves an empty rectangle, and it stays empty all the way up.
            if (ClipChildren)
            {
                childRect.Intersect(this.ControlBoundingRectangle);
            }

            if (parent != null)
            {
                // parent's ClipChildren could be false and
                // grandparent's ClipChildren may be true.
                // so we need to check this up the tree
                return parent.GetClippedChildRectangle(childRect);
            }

            return childRect;
        }

        /// <summary>
        /// Gets the transform matrix that concatenates the transformation of this element and
        /// all of its ancestors including the current control.
        /// </summary>
        /// <value>In control coordinates.</value>
        public RadMatrix TotalTransform
        {
            get
            {
                // perf: creating matrix is not very quick, so we calculate multiplied transform manually

                RadMatrix resultTransform = this.Transform;

                // Appending the parent's total after this element's own matrix maps local points
                // first into parent space and then up to the control. With no scale or rotation,
                // an element at offset (10,5) inside a parent at (20,0) under a root at (0,0) ends
                // up translated by (30,5).
                if (this.parent != null)
                {
                    // All RadMatrix is in parent's content coordinates.
                    resultTransform.Multiply(this.parent.TotalTransform, MatrixOrder.Append);
                }

                return resultTransform;
            }
        }

        /// <summary>
        /// Gets the collection of the children, i.e. layout elements that are layed out by this layout element.
        /// </summary>
        public ILinkedListCollection<LayoutElement> Children
        {
            get
            {
                // The collection is created lazily on first access. A derived class that swaps
                // CreateChildren therefore has to be ready before anything touches Children.
                this.EnsureChildrenCreated();

                return this.children;
            }
        }

        /// <summary>
        /// Ensures the <see cref="Children"/> collection is initialized and creates it if needed.
        /// </summary>
        protected void EnsureChildrenCreated()
        {
            if (this.children == null)
            {
                this.children = this.CreateChildren();
            }
        }

        /// <summary>
        /// Creates the container for the child elements.
        /// </summary>
        /// <returns>A container that must contain only elements of type LayoutElement.</returns>
        protected virtual ILinkedListCollection<LayoutElement> CreateChildren()
        {
            // DocumentCollection is read when the children are first created, so a later SetParent
            // that replaces it does not reach an existing children collection.
            return this.CreateChildrenCollection(this.DocumentCollection);
        }

        /// <summary>
        /// Gets the single private <see cref="DocumentElementStates"/> instance that manages the element state bits.
        /// </summary>
        protected internal DocumentElementStateBitVector BitState
        {
            get
            {
                return this.bitState;
            }
        }

        /// <summary>
        /// Gets the size that this <see cref="LayoutElement"/> computed during first step of layout.
        /// </summary>
        public SizeF DesiredSize
        {
            get
            {
                return this.desiredSize;
            }
            set
            {
                this.desiredSize = value;
            }
        }

        /// <summary>
        /// Gets whether the element is in the process of its "Measure" or not.
        /// </summary>
        /// <returns>
        /// true if the element is in the process of its "Measure"; otherwise, false.
        /// </returns>
        public bool IsMeasureInProgress
        {
            get
            {
                // This flag is true only inside the try/finally in Measure. InvalidateMeasure and
                // OnChildDesiredSizeChanged both use it to tell a nested change during measuring
                // apart from an outside one.
                return this.GetBitState(DocumentElementStates.MeasureInProgressStateKey);
            }
        }

        /// <summary>
        /// Gets or sets the boolean value that shows whether layout policies are bypassed or not.
        /// Layout policy is implemented in <see cref="LayoutElement.MeasureCore"/> and
        /// <see cref="LayoutElement.ArrangeCore"/>. Inherting classes create their layout logic
        /// in <see cref="LayoutElement.MeasureOverride"/> and <see cref="LayoutElement.ArrangeOverride"/>
        /// that are called internally from the respective Core-s.
        /// </summary>
        public bool BypassLayoutPolicies
        {
            get
            {
                return this.GetBitState(DocumentElementStates.BypassLayoutPoliciesStateKey);
            }

            set
            {
                this.SetBitState(DocumentElementStates.BypassLayoutPoliciesStateKey, value);
            }
        }

        /// <summary>
        /// Gets or sets the boolean value that shows whether layout element should notify layout parent of changes.
        /// </summary>
        public bool MeasureWithoutParentNotification
        {
            get
            {
                return this.GetBitState(DocumentElementStates.MeasureWithoutParentNotification);
            }

            set
            {
                this.SetBitState(DocumentElementStates.MeasureWithoutParentNotification, value);
            }
        }

        /// <summary>
        /// Gets the final size for this layout element.
        /// </summary>
        public SizeF Size
        {
            get
            {
                return this.size;
            }

            set
            {
                this.size = value;
            }
        }

        /// <summary>
        /// Gets a value indicating whether this layout element's arrangement is valid.
        /// </summary>
        /// <value>
        /// true if this layout element's arrangement is valid; otherwise, false.
        /// </value>
        public bool IsArrangeValid
        {
            get
            {
                // The dirty flag is the inverse of validity. A new element starts with every state
                // bit at its default, so validity depends on the default of ArrangeDirtyStateKey
                // and on NeverArrangedStateKey, which Arrange checks separately.
                return !this.GetBitState(DocumentElementStates.ArrangeDirtyStateKey);
            }
        }

        /// <summary>
        /// Gets a value indicating whether this layout element's measurement is valid.
        /// </summary>
        /// <value>
        /// true if this layout element's measurement is valid; otherwise, false.
        /// </value>
        public bool IsMeasureValid
        {
            get
            {
                return !this.GetBitState(DocumentElementStates.MeasureDirtyStateKey);
            }
        }

        /// <summary>
        /// Gets the level of this element in the layout tree.
        /// </summary>
        /// <value>The level of this element in the layout tree. Level 0 means that this element is the <see cref="DocumentLayoutBox"/>.</value>
        public byte TreeLevel
        {
            get
            {
                return this.treeLevel;
            }

            protected set
            {
                this.treeLevel = value;
            }
        }

        #region Layout state: Previous layout values

        /// <summary>
        /// Gets the previous constraint (available size) given to this layout
        /// element during the last call to <see cref="Measure" /> that was
        /// not ignored due to the "Measure Cache".
        /// </summary>
        internal SizeF PreviousConstraint
        {
            get
            {
                return this._previousAvailableSize;
            }
        }

        /// <summary>
        /// Gets this layout element's final render size the last time that its "Arrange" method
        /// was called and not ignored due to the "Arrange Cache".
        /// </summary>
        /// <value>
        /// This layout element's final render size the last time that its "Arrange" method
        /// was called and not ignored due to the "Arrange Cache".
        /// </value>
        public RectangleF PreviousArrangeRect
        {
            get
            {
                return this._finalRect;
            }
        }

        #endregion Layout state: Previous layout values

        /// <summary>
        /// Specifies if this element clips its children.
        /// </summary>
        /// <value>False by default. If to clip children override ClipChildren.</value>
        internal virtual bool ClipChildren
        {
            get
            {
                return false;
            }
        }

        /// <summary>
        /// Gets or sets the rule used to align the final size of this element within its parent's content area.
        /// </summary>
        /// <value>
        /// The rule used to align the final size of this element within its parent's content area.
        /// </value>
        public ContentAlignment Alignment
         {
             get
             {
                 return this.alignment;
             }

             set
             {
                 this.alignment = value;
             }
         }

        /// <summary>
        /// Gets value that indicates whether this layout element automatically 
        /// calculates its bounds depending on the <see cref="AutoSize"/> and its children.
        /// </summary>
        [Description("Indicates whether the element would automatically calculate its bounds depending on the value of AutoSizeMode and its children.")]
        public virtual bool AutoSize
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Gets the transform applied to the element. This is part of the transform chain used during the layout arrangment.
        /// </summary>
        /// <value>The transform.</value>
        public RadMatrix Transform
        {
            get
            {
                // Reading Transform writes the current layout offset into the stored matrix each
                // time. Translation is therefore always driven by layoutOffset, and any DX/DY set
                // on the matrix some other way is overwritten.
                this.transform.DX = this.layoutOffset.X;
                this.transform.DY = this.layoutOffset.Y;
                return this.transform;
            }
        }

        private RadMatrix transform = RadMatrix.Identity;
        private ContentAlignment alignment = ContentAlignment.TopLeft;
        internal PerformLayoutType PerformLayoutAfterFinishLayout = PerformLayoutType.None;
        private readonly DocumentElementStateBitVector bitState = new DocumentElementStateBitVector();

        /// <summary>
        /// Initializes a new instance of the <see cref="LayoutElement" /> class.
        /// </summary>
        /// <param name="collection">The collection.</param>
        public LayoutElement(DocumentStructureCollection collection)
        {
            // When no collection is supplied, the element gets a collection of its own. SetParent
            // later replaces it with the parent's, so elements in one tree end up sharing the
            // parent's collection.
            if (collection == null)
            {
                collection = new DocumentStructureCollection(this);
            }

            this.DocumentCollection = collection;
        }

        /// <summary>
        /// Creates the children collection.
        /// </summary>
        /// <param name="collection">The collection.</param>
        /// <returns>A new instance of LayoutElementCollection.</returns>
        protected virtual ILinkedListCollection<LayoutElement> CreateChildrenCollection(DocumentStructureCollection collection)
        {
            return new LayoutElementCollection(collection, this);
        }

        /// <summary>
        /// Called when the value of a bit state represented by key argument has changed.
        /// </summary>
        /// <param name="key">The key of the bit state where the changes occured.</param>
        /// <param name="oldValue">The old value.</param>
        /// <param name="newValue">The new value.</param>
        protected virtual void OnBitStateChanged(DocumentElementStates key, bool oldValue, bool newValue)
        {
        }

        internal bool GetBitState(DocumentElementStates state)
        {
            return this.bitState[state];
        }

        /// <summary>
        /// Sets a value of bit state specified by the key argument.
        /// </summary>
        /// <param name="key">The key of the <see cref="DocumentElementStates"/> that represents the bit state.</param>
        /// <param name="value">The value.</param>
        protected internal virtual void SetBitState(DocumentElementStates key, bool value)
        {
            // OnBitStateChanged fires only on a real change. Writing through BitState[...]
            // directly, as most of this class does, changes the bit without calling the hook.
            if (this.bitState[key] == value)
            {
                return;
            }

            bool oldValue = this.bitState[key];

            this.bitState[key] = value;
            this.OnBitStateChanged(key, oldValue, value);
        }

        /// <summary>
        /// invalidates the cached value of the bounding rectangle.
        /// </summary>
        private void InvalidateBoundingRectangle()
        {
        }

        #region Layout tree integrity

        /// <summary>
        /// Verifies that the element that has been passed is acceptable to be set as the parent of this element at a certain level of the document model tree.
        /// If the behavior is not-acceptable an <see cref="InvalidOperationException"/> is thrown.
        /// </summary>
        /// <remarks>
        /// Please note that this method is applied with level one by one (only for an individual level and its parent).
        /// </remarks>
        /// <param name="newParent">The element that is to be validated as a valid parent of this element at a certain level.</param>
        protected virtual void ValidateParent(LayoutElement newParent)
        {
            // Allowed nesting: a floating block can parent anything; inline goes in paragraph;
            // paragraph and table go in section or table cell; section goes in document; row goes
            // in table; cell goes in row. A null parent (detaching) is always accepted, which also
            // makes the explicit DocumentLayoutBox/null case redundant.
            bool isAllowedParent = newParent is FloatingBlockLayoutBox
                || (this is InlineLayoutBox && newParent is ParagraphLayoutBox)
                || (this is ParagraphLayoutBox && (newParent is SectionLayoutBox || newParent is TableCellLayoutBox))
                || (this is SectionLayoutBox && newParent is DocumentLayoutBox)
                || (this is TableLayoutBox && (newParent is SectionLayoutBox || newParent is TableCellLayoutBox))
                || (this is TableRowLayoutBox && newParent is TableLayoutBox)
                || (this is TableCellLayoutBox && newParent is TableRowLayoutBox)
                || (this is DocumentLayoutBox && newParent == null)
                || newParent == null;

            if (!isAllowedParent)
            {
                // newParent cannot be null here, because null is always allowed above, so GetType
                // on it is valid.
                throw new InvalidOperationException("Cannot set parent of type " + newParent.GetType().Name + " to element of type " + this.GetType().Name);
            }
        }

        /// <summary>
        /// ValidateParent is not called on this path.
        /// </summary>
        internal void SetParent(LayoutElement newParent)
        {
            // newParent must be non-null; it is dereferenced before any check. The element also
            // adopts the parent's document collection and takes a tree level one deeper than the
            // parent's.
            this.DocumentCollection = newParent.DocumentCollection;
            // The byte cast is unchecked by default, so a parent at level 255 gives its child
            // level 0.
            this.treeLevel = (byte)(newParent.treeLevel + 1);

            // The current parent is passed as the old one before SetParentCore replaces the field,
            // so overrides see both values.
            this.SetParent(this.parent, newParent);
        }

        /// <summary>
        /// Changes the parent for the layout element.
        /// </summary>
        /// <param name="oldParent">The old parent.</param>
        /// <param name="newParent">The new parent.</param>
        protected virtual void SetParent(LayoutElement oldParent, LayoutElement newParent)
        {
            this.SetParentCore(newParent);
        }

        /// <summary>
        /// Gets a value indicating whether the element tree is still in valid state.
        /// </summary>
        /// <returns>True if the element is valid for all manipulations, otherwise false.</returns>
        protected internal bool IsInValidState(bool checkElementTree)
        {
            return true;
        }

        #endregion

        protected void SetParentCore(LayoutElement newParent)
        {
            // Re-parenting to the same element raises no events.
            if (this.parent == newParent)
            {
                return;
            }

            // ParentChanging handlers still see the old Parent, and ParentChanged handlers see the
            // new one. This order has to be kept for subscribers that detach from the old parent.
            this.OnParentChanging();

            this.parent = newParent;

            this.OnParentChanged();
        }

        /// <summary>
        /// Determines the largest La area transform space rectangle size that will
        /// fit the given rectangle after the provided layout transform is done
        /// </summary>
        /// <param name="layoutTransform">La area transform that will be applied to the resulting rectangle.</param>
        /// <param name="transformSpaceBounds">Size of the rectangle <see cref="LayoutTransformLayoutBox.FindMaximalAreaLocalSpaceRect(RadMatrix,SizeF)" /> is searching area.</param>
        private SizeF FindMaximalAreaLocalSpaceRect(RadMatrix layoutTransform, SizeF transformSpaceBounds)
        {
            // We only deal with width and height, so this can be a rect
            // Start of by setting this areas bounds to that of the input-rectangle.
            float resultWidth = transformSpaceBounds.Width;
            float resultHeight = transformSpaceBounds.Height;

            // Check for the trivial cases...
            if (DoubleUtil.IsZero(resultWidth) || DoubleUtil.IsZero(resultHeight))
            {
                return new SizeF(0.0f, 0.0f);
            }

            bool resultIsWidthInfinite = float.IsInfinity(resultWidth);
            bool resultIsHeightInfinite = float.IsInfinity(resultHeight);
            // With both sides unbounded, no finite fit exists, so both sides come back infinite.
            if (resultIsWidthInfinite && resultIsHeightInfinite)
            {
                // The rect is infinite on both sides, so we don't know what part of the layout transform would fit into it.
                // Therefore we choose the most simple one that maximizes the area.
                return new SizeF(float.PositiveInfinity, float.PositiveInfinity);
            }

            // With one side unbounded, the finite side stands in for it. A width of infinity and a
            // height of 40 are treated as 40 by 40 for the rest of the calculation.
            if (resultIsWidthInfinite)
            {
                // The fit-rect is infinite in the width-parameter.
                // Base the result on height only.
                resultWidth = resultHeight;
            }
            else if (resultIsHeightInfinite)
            {
                // The fit-rect is infinite in the height-parameter.
                // Base the result on the with-parameter only.
                resultHeight = resultWidth;
            }

            // A non-invertible matrix collapses an axis, so no positive size maps back into the
            // bounds.
            if (!layoutTransform.IsInvertible)
            {
                // Rectangle with zero dimensions (or at least in one dimension)...
                // Cannot get smaller than this..
                return new SizeF(0.0f, 0.0f);
            }

            // Do the transformation...
            float aM11 = layoutTransform.M11;
            float aM12 = layoutTransform.M12;
            float aM21 = layoutTransform.M21;
            float aM22 = layoutTransform.M22;

            float a = 0;
            float b = 0;
            // A zero off-diagonal term means an axis-aligned case, where each side is limited by
            // one bound divided by its scale. For a scale of 2 on both axes and bounds of 100 by
            // 60, this gives 50 by 30.
            if (DoubleUtil.IsZero(aM12) || DoubleUtil.IsZero(aM21))
            {
                // Handle the case of rectangle where rotation is a multiple of 90 degrees. The same case as orthogonal-case
                float maximumAreaRectangleBasedOnHeight = resultIsHeightInfinite
                    ? float.PositiveInfinity
                    : Math.Abs(resultHeight / aM22);

                float maximumAreaRectangleBasedOnWidth = resultIsWidthInfinite
                    ? float.PositiveInfinity
                    : Math.Abs(resultWidth / aM11);

                if (DoubleUtil.IsZero(aM12))
                {
                    if (DoubleUtil.IsZero(aM21))
                    {
                        // Transform is rectangular rotate by 180 degrees...
                        // Any size is ok to us.
                        b = maximumAreaRectangleBasedOnHeight;
                        a = maximumAreaRectangleBasedOnWidth;
                    }
                    else
                    {
                        // Arbitrarily take half a strip of the infinite strip
                        b = Math.Min(0.5f * Math.Abs(resultWidth / aM21), maximumAreaRectangleBasedOnHeight);
                        a = maximumAreaRectangleBasedOnWidth - aM21 * b / aM11;
                    }
                }
                else
                {
                    // And the other way around...
                    a = Math.Min(0.5f * Math.Abs(resultHeight / aM12), maximumAreaRectangleBasedOnWidth);
                    b = maximumAreaRectangleBasedOnHeight - aM12 * a / aM22;
                }
            }
            else if (DoubleUtil.IsZero(aM11) || DoubleUtil.IsZero(aM22))
            {
                // Handle the case of orthogonal transforms (90 degree multipliers).
                // Just flip width and height, because the bound does not at all fit the first rectangle!
                float t1 = Math.Abs(resultHeight / aM12);
                float t2 = Math.Abs(resultWidth / aM21);

                if (DoubleUtil.IsZero(aM11))
                {
                    if (DoubleUtil.IsZero(aM22))
                    {
                        // Transform is rectangular rotate by 180 degrees...
                        // Any size is ok to us.
                        b = t2;
                        a = t1;
                    }
                    else
                    {
                        // Arbitrarily take half a strip of the infinite strip
                        b = Math.Min(0.5f * Math.Abs(resultHeight / aM22), t2);
                        a = t1 - aM22 * b / aM12;
                    }
                }
                else
                {
                    // And the other way around...
                    a = Math.Min(0.5f * Math.Abs(resultWidth / aM11), t1);
                    b = t2 - aM11 * a / aM21;
                }
            }
            else
            {
                // The next simple case is where rotation is "small" so that the result rectangle has its major sides
                // as width and height (non-swapping).
                float maximumAreaRectangleBasedOnWidth1 = Math.Abs(resultWidth / aM11);
                float maximumAreaRectangleBasedOnWidth2 = Math.Abs(resultWidth / aM21);
                float maximumAreaRectangleBasedOnHeight1 = Math.Abs(resultHeight / aM12);
                float maximumAreaRectangleBasedOnHeight2 = Math.Abs(resultHeight / aM22);

                // Compute minimum on each edge
                a = Math.Min(maximumAreaRectangleBasedOnHeight1, maximumAreaRectangleBasedOnWidth1) * 0.5f;
                b = Math.Min(maximumAreaRectangleBasedOnWidth2, maximumAreaRectangleBasedOnHeight2) * 0.5f;

                // Handling the case where one horizontal and one vertical strip overlap

                // Find out which strips do not contain optimal rect
                if ((DoubleUtil.GreaterThanOrClose(maximumAreaRectangleBasedOnWidth1, maximumAreaRectangleBasedOnHeight1)
                        && DoubleUtil.LessThanOrClose(maximumAreaRectangleBasedOnWidth2, maximumAreaRectangleBasedOnHeight2))
                    || (DoubleUtil.LessThanOrClose(maximumAreaRectangleBasedOnWidth1, maximumAreaRectangleBasedOnHeight1)
                        && DoubleUtil.GreaterThanOrClose(maximumAreaRectangleBasedOnWidth2, maximumAreaRectangleBasedOnHeight2)))
                {
                    // look at the rectangle
                    RectangleF testRect = TelerikHelper.GetBoundingRect(new RectangleF(0, 0, a, b), layoutTransform);
                    float testScaleX = resultWidth / testRect.Width;
                    float testScaleY = resultHeight / testRect.Height;
                    float testScale = Math.Min(testScaleX, testScaleY);
                    // A zero-width or zero-height test rectangle makes the scale infinite or NaN.
                    // In that case the unscaled candidate is kept.
                    if (!(float.IsNaN(testScale) || float.IsInfinity(testScale)))
                    {
                        a *= testScale;
                        b *= testScale;
                    }
                }
            }

            return new SizeF(a, b);
        }

        private void SetLayoutParams(PointF newOffset, SizeF newSize)
        {
            // The comparison uses a tolerance, so jitter from float rounding does not rewrite the
            // offset or size.
            bool layoutParamsChanged = !DoubleUtil.AreClose(newOffset, this.layoutOffset)
                || !DoubleUtil.AreClose(new Model.SizeF(newSize.Width, newSize.Height), this.Size);

            // InvalidateOnArrangeStateKey, set by Measure when the desired size changed, forces
            // this block to run. It only clears the flag when the values are still close.
            if (this.GetBitState(DocumentElementStates.InvalidateOnArrangeStateKey) || layoutParamsChanged)
            {
                if (layoutParamsChanged)
                {
                    this.layoutOffset = newOffset;

                    this.Size = new SizeF(newSize.Width, newSize.Height);
                }

                // The flag is cleared on every pass through this method, so one arrange consumes
                // one invalidation.
                this.BitState[DocumentElementStates.InvalidateOnArrangeStateKey] = false;
            }
        }

        #region Methods to make the element dirty state and start new layout on next layout cycle

        /// <summary>
        /// Invalidates the measurement state (layout) for an element.
        ///            The next time that layout is updated for this element its
        ///            "Measure" method will be called even if "Measure" is not called
        ///            explicitly (via "Measure" or via the ImplicitMeasure
        ///            ContextLayoutManager), as would be the case if "Measure" was
        ///            called with the same constraints during the last layout pass
        ///            (assuming that the constraints had not changed). If
        ///            "InvalidateMeasure" is not called during a layout pass then layout
        ///            will only be updated (after the initial update) if a different
        ///            constraint is passed to "Measure" from the previous constraint, or if
        ///            "MeasureOverride" is explicitly called for this element.
        /// </summary>
        public virtual void InvalidateMeasure()
        {
            // The non-recursive overload only marks this element. Derived classes hear about it
            // through OnInvalidateMeasure, which runs after the bit is set.
            this.InvalidateMeasure(false);

            // Invalidate anything holding a reference to the DesiredSize
            this.OnInvalidateMeasure();
        }

        /// <summary>
        /// Called when the invalidation state (dirty flag) for layout is set.
        ///            This invalidation can come from InvalidateMeasure or InvalidateArrange.
        /// </summary>
        protected virtual void OnInvalidateMeasure()
        {
        }

        /// <summary>
        /// Set the IsDirty bit. This bit is checked in ArrangeCore() and causes a layout update on next pass if it is set.
        /// </summary>
        internal void InvalidateMeasureInternal()
        {
            // This sets the bit with no recursion and no state checks.
            this.BitState[DocumentElementStates.MeasureDirtyStateKey] = true;
        }

        /// <summary>
        /// Invalidates the measurement state (layout) for an element.
        /// The next time that layout is updated for this element its
        ///            "Measure" method will be called even if "Measure" is not called
        ///            explicitly (via "Measure" or via the ImplicitMeasure
        ///            ContextLayoutManager), as would be the case if "Measure" was
        ///            called with the same constraints during the last layout pass
        ///            (assuming that the constraints had not changed). If
        ///            "InvalidateMeasure" is not called during a layout pass then layout
        ///            will only be updated (after the initial update) if a different
        ///            constraint is passed to "Measure" from the previous constraint, or if
        ///            "MeasureOverride" is explicitly called for this element.
        /// </summary>
        /// <param name="recursive">Whether to make the invalidation recursive,
        /// affecting the whole sub-tree of this <see cref="LayoutElement"/>.</param>
        public void InvalidateMeasure(bool recursive)
        {
            if (!this.IsInValidState(true))
            {
                // If main tree is invalid, we cannot assume main tree is reachable from
                // us.  We can run into closed branches whose bits are already set. 
                // We don't want to stop then.
                this.BitState[DocumentElementStates.MeasureDirtyStateKey] = true;
                return;
            }

            
            // While a measure is running, the bit is not set. A request made during
            // MeasureOverride would otherwise be wiped out when Measure clears the dirty bit after
            // MeasureCore returns.
            if (!this.GetBitState(DocumentElementStates.MeasureDirtyStateKey) 
                && !this.GetBitState(DocumentElementStates.MeasureInProgressStateKey))
            {
                // Set the Measure Dirty bit marking the "MeasureDuringArrange" avenue open.
                this.BitState[DocumentElementStates.MeasureDirtyStateKey] = true;
            }


            // The recursion calls the recursive overload on each child, so every descendant is
            // marked. It also creates child collections that did not exist yet.
            if (recursive)
            {
                ICollection<LayoutElement> children = Children;
                foreach (LayoutElement child in children)
                {
                    child.InvalidateMeasure(true);
                }
            }
        }

        /// <summary>
        /// Invalidates the arrangement for an element. The next time that layout
        ///            is updated for this element its "Arrange" method will be
        ///            called even if "Arrange" is not called explicitly (via "Arrange"
        ///            or via the ImplicitArrange ContextLayoutManager),
        ///            as would be the case if "Arrange" was called
        ///            with the same constraints during the last layout pass. If
        ///            "InvalidateArrange" is not called during a layout pass layout
        ///            will only be updated (after the initial update) if a different
        ///            constraint is passed to "Arrange" from the previous constraint, or if
        ///            "ArrangeOverride" is explicitly called for this element.
        /// </summary>
        public void InvalidateArrange()
        {
            this.InvalidateArrange(false);

            // Invalidate anything holding a reference to the DesiredSize
            this.OnInvalidateArrange();
        }

        /// <summary>
        /// Called when the invalidation state (dirty flag) for layout is set.
        ///            This invalidation can come from InvalidateMeasure or InvalidateArrange.
        /// </summary>
        protected virtual void OnInvalidateArrange()
        {
        }

        /// <summary>
        /// Set the IsDirty bit. This bit is checked in ArrangeCore() and causes a layout update on next pass if it is set.
        /// </summary>
        internal void InvalidateArrangeInternal()
        {
            this.BitState[DocumentElementStates.ArrangeDirtyStateKey] = true;
        }

        /// <summary>
        /// Invalidates the arrangement for an element. The next time that layout 
        /// is updated for this element its "Arrange" method will be 
        /// called even if "Arrange" is not called explicitly (via "Arrange" 
        /// or via the ImplicitArrange ContextLayoutManager), 
        /// as would be the case if "Arrange" was called 
        /// with the same constraints during the last layout pass. If 
        /// "InvalidateArrange" is not called during a layout pass layout 
        /// will only be updated (after the initial update) if a different 
        /// constraint is passed to "Arrange" from the previous constraint, or if 
        /// "ArrangeOverride" is explicitly called for this element.
        /// </summary>
        public void InvalidateArrange(bool recursive)
        {
            if (!this.IsInValidState(true))
            {
                // If main tree is invalid, we cannot assume main tree is reachable from
                // us.  We can run into closed branches whose bits are already set. 
                // We don't want to stop then.
                this.SetBitState(DocumentElementStates.ArrangeDirtyStateKey, true);
                return;
            }

            // This follows the same rule as measure: no dirty mark while ArrangeCore is running,
            // because Arrange clears the bit when it finishes.
            if (!this.GetBitState(DocumentElementStates.ArrangeDirtyStateKey) && !this.GetBitState(DocumentElementStates.ArrangeInProgressStateKey))
            {
                // Set the Arrange Dirty bit marking the "MeasureDuringArrange" avenue open.
                this.BitState[DocumentElementStates.ArrangeDirtyStateKey] = true;
            }

            if (recursive)
            {
                ICollection<LayoutElement> children = this.Children;
                foreach (LayoutElement child in children)
                {
                    // The recursive variant is used, so OnInvalidateArrange is not raised for
                    // descendants.
                    child.InvalidateArrange(recursive);
                }
            }
        }

        #endregion

        #region Layout system method

        /// <summary>
        /// Updates the position of child elements in response to a layout cycle.
        /// <see cref="Arrange"/> is wrapped around the layout policy that is
        /// implemented in <see cref="ArrangeCore"/>. The layout policy that is defined in
        /// <see cref="LayoutElement.ArrangeCore"/> can be the custom layout policy, which is
        /// defined in the inheriting class or the default layout policy that should lay out the
        /// child elements appropriately, if it does not have custom layout, e.g.
        /// <see cref="SectionLayoutBox"/> has a vertical layout logic, which can be overridden.
        /// Call InvalidateArrange when the arrangement of child elements has changed. When an
        /// altered state does not affect the layout system (such as changing the color of text),
        /// do not call this method.
        /// </summary>
        /// <param name="finalRect">The final area within the parent in which this element element should position itself or its child
        ///            elements.</param>
        public void Arrange(RectangleF finalRect)
        {
            // Arrange needs a finite, real rectangle, unlike Measure, which accepts infinity.
            // Negative sizes are let through and clamped in ArrangeCore.
            if (float.IsPositiveInfinity(finalRect.Width) || float.IsPositiveInfinity(finalRect.Height) ||
                float.IsNaN(finalRect.Width) || float.IsNaN(finalRect.Height))
            {
                LayoutElement parent = this.Parent;
                string message = string.Format("Arrange with infinity or NaN size (parent: {0}; this: {1})",
                        parent != null ? parent.GetType().FullName : "", this.GetType().FullName);
                throw new InvalidOperationException(message);
            }

            // Arrange always follows a measure. A never-measured element is measured against the
            // rectangle it is about to get, and a dirty one against its last constraint.
            if (this.GetBitState(DocumentElementStates.MeasureDirtyStateKey)
                || this.GetBitState(DocumentElementStates.NeverMeasuredStateKey))
            {
                // Elements cannot be arranged unless they have been measured first.
                // have some sort of protection against this.
                try
                {
                    // The flag stops the nested Measure from flagging InvalidateOnArrange and from
                    // notifying the parent, since the parent is the one arranging now. The finally
                    // block clears it even if Measure throws.
                    this.SetBitState(DocumentElementStates.MeasureDuringArrangeStateKey, true);

                    if (this.GetBitState(DocumentElementStates.NeverMeasuredStateKey))
                    {
                        // This is the first time that layout is occurring. 
                        // This element still needs to be measured, but one doesn't
                        // have a constraint size to measure against. In this case,
                        // measure against the size that this element will eventually
                        // end up being arranged against.

                        lock (this.DocumentCollection)
                        {
                            this.Measure(finalRect.Size);
                        }
                    }
                    else
                    {
                        // This element is being arranged now, but it's dirty due
                        // to an InvalidateMeasure call. Last valid constraint is the 
                        // best guess at this point.

                        lock (this.DocumentCollection)
                        {
                            this.Measure(this._previousAvailableSize);
                        }
                    }
                }
                finally
                {
                    this.SetBitState(DocumentElementStates.MeasureDuringArrangeStateKey, false);
                }
            }

            // The arrange cache is skipped when the element is dirty, never arranged, given a
            // different rectangle (within tolerance), or not auto-sized. A fixed-size element
            // therefore re-arranges on every call.
            if (!this.IsArrangeValid ||
                this.GetBitState(DocumentElementStates.NeverArrangedStateKey) ||
                !DoubleUtil.AreClose(finalRect, this._finalRect) ||
                !this.AutoSize)
            {
                // if same size, actualsize was validated during this element's measure
                this.BitState[DocumentElementStates.NeverArrangedStateKey] = false;

                // The in-progress bit makes InvalidateArrange calls from inside ArrangeCore
                // no-ops. The finally block clears it even if ArrangeCore throws.
                this.BitState[DocumentElementStates.ArrangeInProgressStateKey] = true;
                try
                {
                    this.ArrangeCore(finalRect);
                }
                finally
                {
                    this.BitState[DocumentElementStates.ArrangeInProgressStateKey] = false;
                }

                // The cache key and dirty flag are updated only after ArrangeCore succeeds. After
                // an exception the next Arrange runs in full again.
                this._finalRect = finalRect;
                this.BitState[DocumentElementStates.ArrangeDirtyStateKey] = false;
            }
        }

        #region Layout policy managment

        /// <summary>
        /// Updates the position of child elements in response to a layout cycle.
        /// The default implementation uses <see cref="ArrangeOverride"/>
        /// as the layout policy implementation.
        /// </summary>
        /// <param name="finalRect">The final area within the parent that this element should use to arrange itself and its children.</param>
        protected virtual void ArrangeCore(RectangleF finalRect)
        {
            // This is the smallest size that the element can be.
            if (!this.AutoSize)
            {
                // A fixed-size element ignores the size offered by finalRect, uses only its
                // location, and keeps its own Size.
                SizeF size = this.Size;
                this.ArrangeOverride(new SizeF(size.Width, size.Height));
                this.SetLayoutParams(finalRect.Location, new SizeF(size));
                return;
            }

            // By default ElementBypassesLayoutPolicies are false thus the following code is
            // run on every layout element
            // DefaultLayoutElement for example has BypassLayoutPolicies = true so nothing after the if is executed
            if (this.BypassLayoutPolicies)
            {
                // User-specified Size is ignored when ElementBypassesLayoutPolicies is true.
                // Other than that it is treated as usual.
                SizeF arrangedSize = this.ArrangeOverride(finalRect.Size);
                this.SetLayoutParams(finalRect.Location, arrangedSize);
                return;
            }

            // arrange size is the larger of the final element's size or the size that the element
            // expanded to in Measure (it's DesiredSize).
            SizeF arrangeSize = finalRect.Size;
            // Negative incoming sizes are clamped to zero before comparing with the desired size.
            arrangeSize.Width = Math.Max(0, arrangeSize.Width);
            arrangeSize.Height = Math.Max(0, arrangeSize.Height);
            SizeF desiredSize = SizeF.Empty;

            // When the measure result was larger than the constraint, the unclipped box holds that
            // result, and it takes priority over DesiredSize.
            SizeBox sizeBox = this.UnclippedDesiredSize;
            if (sizeBox != null)
            {
                desiredSize = new SizeF(sizeBox.Width, sizeBox.Height);
            }
            else
            {
                desiredSize = new SizeF(this.DesiredSize.Width, this.DesiredSize.Height);
            }

            // An element is never arranged smaller than it measured. A final rectangle of 80 by 30
            // with a desired size of 120 by 40 is arranged at 120 by 40.
            if (DoubleUtil.LessThan(arrangeSize.Width, desiredSize.Width))
            {
                arrangeSize.Width = desiredSize.Width;
            }
            if (DoubleUtil.LessThan(arrangeSize.Height, desiredSize.Height))
            {
                arrangeSize.Height = desiredSize.Height;
            }

            // Layout transform may expand or shrink element's bounds.
            // Make bounds fit Element's Layout Transform.
            LayoutTransformData visualTransformData = this.layoutTransformDataField;
            // Transform data exists only if the last MeasureCore saw a non-identity transform. The
            // arrange size is then recomputed in local space.
            if (visualTransformData != null)
            {
                // Find maximal area rectangle that this element could get inside parent constraints.
                SizeF maxSize = this.FindMaximalAreaLocalSpaceRect(visualTransformData.transform, arrangeSize);
                arrangeSize = maxSize;

                // Transform'd into parent bounds input argument was not big enough to render this element
                // just pass the parent's available size (the aggregated transform will take effect later, in Render).
                desiredSize = visualTransformData.UntransformedDS;
                // If the best-fitting rectangle is non-zero but still smaller than the
                // untransformed measure, the element falls back to its measured size and
                // overflows.
                if (!DoubleUtil.IsZero(maxSize.Width) && !DoubleUtil.IsZero(maxSize.Height)
                    && (DoubleUtil.LessThan(maxSize.Width, desiredSize.Width) || DoubleUtil.LessThan(maxSize.Height, desiredSize.Height)))
                {
                    arrangeSize = desiredSize;
                }

                // This applies the same never-below-measured rule as the untransformed path, now
                // against the pre-transform desired size.
                if (DoubleUtil.LessThan(arrangeSize.Width, desiredSize.Width))
                {
                    arrangeSize.Width = desiredSize.Width;
                }
                if (DoubleUtil.LessThan(arrangeSize.Height, desiredSize.Height))
                {
                    arrangeSize.Height = desiredSize.Height;
                }
            }

            // The returned size, not arrangeSize, becomes the element's Size.
            SizeF rawSize = this.ArrangeOverride(arrangeSize);

            // Here's the "do as I say, not as I do" part.   ArrangeOverride returns the true desired
            // size, whereas all other code in LayoutManager must be aware only of what's above this element
            // and must claim that we take less space than ArrangeOverride returned.

            SizeF alignedSize = rawSize;
            // Alignment uses the clamped final rectangle, not the enlarged arrange size. A
            // 120-wide result aligned centrally in an 80-wide slot at x=0 gets an offset of -20.
            SizeF finalRectSize = new SizeF(
                Math.Max(0, finalRect.Width),
                Math.Max(0, finalRect.Height));

            ContentAlignment elementAlignment = this.Alignment;

            RectangleF renderSize = LayoutUtils.Align(alignedSize, new RectangleF(finalRect.Location, finalRectSize), elementAlignment);

            this.SetLayoutParams(renderSize.Location, rawSize);
        }

        /// <summary>
        /// Custom layout logic that arranges child elements. Inheritor classes override this method to
        /// provide some custom layout in accordance with inherited from LayoutElement top level
        /// abstraction. The default implementation calls <c>Arrange</c>
        /// on all LayoutElements which are children of the element which this method is called from in element
        /// tree.
        /// </summary>
        /// <param name="finalSize">The final size.</param>
        /// <returns>The size that the element uses.</returns>
        protected virtual SizeF ArrangeOverride(SizeF finalSize)
        {
            // Default LayoutElement does not have a layout logic thus we simply
            // assign each child the with same size.
            ICollection<LayoutElement> children = this.Children;
            foreach (LayoutElement child in children)
            {
                // Every child gets the full final size at the local origin, so children overlap
                // one another.
                RectangleF rect = new RectangleF(PointF.Empty, finalSize);
                child.Arrange(rect);
            }

            // The offered size is returned whatever the children report.
            return finalSize;
        }

        #endregion

        #region Measure system method

        /// <summary>
        /// Measures the desired size for this element. 
        /// Desired size should be equal to the actual size that object will need
        /// to render itself for a given constraint
        /// The layout policies are implemented in <see cref="LayoutElement.MeasureCore"/>,
        /// which defines the logic for handling transform, preferred size
        /// and calling the arrangement process <see cref="LayoutElement.MeasureOverride"/>,
        /// which controls and arranges child elements by calling measure on them.
        /// The algorithm in Measure keeps track of whether or not there has been a change, and if so propagates
        /// the call through all LayoutElements in element tree.
        /// This technique is used to make the method efficient. Many elements in a typical
        /// layout element tree make a repeated measure call with the same constraints for layout and performance.
        /// Measure can exit early for those instances. For instances in which there is no change,
        /// the layout logic does no work in order to make measure pass very fast.
        /// </summary>
        /// <param name="availableSize">
        /// Specifies the 2d area size that is available for this element to use.
        /// Available size can be infinity when the element is free to decide about its size.
        /// </param>
        public void Measure(SizeF availableSize)
        {
            // Infinity is allowed and means unconstrained. NaN has no meaningful comparison and is
            // rejected before it can reach the cache key.
            if (float.IsNaN(availableSize.Width) || float.IsNaN(availableSize.Height))
            {
                throw new InvalidOperationException("Measure with NaN available size");
            }

            // Check if this element was measured on this layout pass.
            // If it was and it has not been invalid since then we don't need to go through the
            // user-overridable MeasureCore and exit early.
            if (this.IsMeasureValid &&
                !this.GetBitState(DocumentElementStates.NeverMeasuredStateKey) &&
                DoubleUtil.AreClose(availableSize, this._previousAvailableSize))
            {
                // Quit measuring once there is nothing to do. 
                return;
            }

            // The never-measured flag is cleared before MeasureCore, so an exception there still
            // counts as measured. Arrange then uses the stored constraint.
            this.BitState[DocumentElementStates.NeverMeasuredStateKey] = false;

            // Remember the previous desired size so we can check if the element should be rearranged.
            // This measurement will allow us to get the new desire size.
            SizeF oldSize = this.desiredSize;

            // A new measurement can change the size, so the arrange cache is invalidated before
            // the result is known.
            this.InvalidateArrange();


            // Allow the measure to happen on the element because we are not using
            // the cache.
            this.BitState[DocumentElementStates.MeasureInProgressStateKey] = true;

            SizeF desired = new SizeF();

            // The constraint is saved in the finally block even when MeasureCore throws, so a
            // later Arrange of a dirty element measures against that constraint.
            try
            {
                desired = this.MeasureCore(availableSize);
            }
            finally
            {
                this.BitState[DocumentElementStates.MeasureInProgressStateKey] = false;
                this._previousAvailableSize = availableSize;
            }

            // MeasureCore must produce a finite, real size. A derived class that returns infinity
            // for an unbounded constraint fails here, after the constraint has already been saved.
            if (float.IsPositiveInfinity(desired.Width) || float.IsPositiveInfinity(desired.Height))
            {
                string message = string.Format("MeasureOverride returned positive infinity: {0}",
                        this.GetType().FullName);
                throw new InvalidOperationException(message);
            }

            if (float.IsNaN(desired.Width) || float.IsNaN(desired.Height))
            {
                string message = string.Format("MeasureOverride returned NaN: {0}", this.GetType().FullName);
                throw new InvalidOperationException(message);
            }


            // The dirty bit is cleared only after a valid result. An exception leaves the element
            // dirty, so the next Measure does the work again.
            this.BitState[DocumentElementStates.MeasureDirtyStateKey] = false;

            // Set DesiredSize to newly measured size.
            this.desiredSize = desired;

            // notify parent that this element is changed
            bool isDesiredSizeChanged = !DoubleUtil.AreClose(oldSize, desired);
            // The parent is told only about real size changes made outside an arrange-driven
            // measure. When the parent is itself measuring, it is not told, because it reads
            // DesiredSize right after this returns.
            if (!this.GetBitState(DocumentElementStates.MeasureDuringArrangeStateKey)
                && isDesiredSizeChanged)
            {
                // This flag makes the next SetLayoutParams run even when the offset and size look
                // unchanged.
                this.BitState[DocumentElementStates.InvalidateOnArrangeStateKey] = true;

                LayoutElement parent = this.Parent;

                if (parent != null && !parent.GetBitState(DocumentElementStates.MeasureInProgressStateKey))
                {
                    //invokes OnChildDesiredSizeChanged in the parent layout element
                    parent.OnChildDesiredSizeChanged(this);
                }
            }
        }

        /// <summary>
        /// The desired size is set directly, without measuring and without notifying the parent.
        /// </summary>
        internal void SetDesiredSize(SizeF desiredSize, bool setIsValidDesireSize = false)
        {
            this.desiredSize = desiredSize;

            this.InvalidateBoundingRectangle();

            // With the flag set, every dirty ancestor that is not measuring is marked valid,
            // including this element. The next Measure with the same constraint then returns from
            // the cache.
            if (setIsValidDesireSize)
            {
                LayoutElement currentElement = this;
                while (currentElement != null)
                {
                    if (!currentElement.IsMeasureValid
                        && !currentElement.GetBitState(DocumentElementStates.MeasureInProgressStateKey))
                    {
                        currentElement.BitState[DocumentElementStates.MeasureDirtyStateKey] = false;
                    }

                    currentElement = currentElement.Parent;
                }
            }
        }

        /// <summary>
        /// The default implementation of measurement process.
        /// The measurement process is implemented in
        /// <see cref="MeasureOverride" /> where child elements are specified to be measured.
        /// The layout logic in this MeasureCore is split into couple sections.
        /// Firstly here <see cref="MeasureOverride" /> is called.
        /// Different cases are handled in MeasureOverride, e.g.
        /// <see langword="AutoSize" /> and the normal stack layout defined in default
        /// layout policy are described in <see cref="MeasureOverride" /> and
        /// <see cref="MeasureCore" />.
        /// </summary>
        /// <returns>A SizeF object.</returns>
        protected virtual SizeF MeasureCore(SizeF availableSize)
        {
            // This is the size that the element is constrained to.
            // Calling Math.Max(0,) is unnecessary unless a transform is applied which specifies negative scale /shear;
            // the computations, however, are still stable.
            if (!this.AutoSize)
            {
                // A fixed-size element reports its own Size and measures children only for their
                // side effects. In bypass mode it reports an empty size.
                SizeF size = new SizeF(this.Size);
                this.MeasureOverride(size);

                if (this.BypassLayoutPolicies)
                {
                    size = SizeF.Empty;
                }

                return size;
            }

            // Bypass returns MeasureOverride unchanged, with no clamping, transform or
            // unclipped-size tracking. Only the checks in Measure apply.
            if (this.BypassLayoutPolicies)
            {
                // User-specified Size is ignored when ElementBypassesLayoutPolicies is true
                return this.MeasureOverride(availableSize);
            }

            // Negative constraints become zero. Infinity passes through.
            SizeF constrained = new SizeF(Math.Max(availableSize.Width, 0), Math.Max(availableSize.Height, 0));
            LayoutTransformData visualTransformData = this.layoutTransformDataField;
            RadMatrix visualTransform = this.Transform;

            // There is an optimization here. If visualTransformDataField is not null it
            // has been seen that the transformation is used during the current layout cycle.
            // The other wayto handle that logic could be to check in every pass whether
            // Transform is not Identity. The transforms are used relatively rarely so
            // this code avoids calling it all the time.
            if (!visualTransform.IsIdentity)
            {
                if (visualTransformData == null)
                {
                    visualTransformData = new LayoutTransformData();
                    this.layoutTransformDataField = visualTransformData;
                }
                // UntransformedDS is reset on every pass, so a stale measurement from an earlier
                // constraint never reaches ArrangeCore.
                visualTransformData.CreateTransformSnapshot(this.Transform);

                // reset UntransformedDS every time measure pass was called because constraint could be changed.
                visualTransformData.UntransformedDS = new SizeF();
            }
            else if (visualTransformData != null)
            {
                // the transformation was present before, but now was removed.
                visualTransformData = null;
                this.layoutTransformDataField = null;
            }

            if (visualTransformData != null)
            {
                // Find maximal area rectangle that could fit the constraint and, after the transform is applied, the element will fit the constraint.
                constrained = this.FindMaximalAreaLocalSpaceRect(visualTransformData.transform, constrained);
            }

            // Constrain to the element's min/max settings, clamping at zero protects us from min > max case.
            constrained.Width = Math.Max(0, constrained.Width);
            constrained.Height = Math.Max(0, constrained.Height);

            // The layout policy or which is called "Measure Override" is called here.
            // This is it, all layout policies are placed inside "Measure Override" method.
            SizeF measureSize = this.MeasureOverride(constrained);

            // We need to constrain output size because element could return PositiveInfinity size
            // even if availableSize is finite.
            measureSize = new SizeF(Math.Max(measureSize.Width, 0), Math.Max(measureSize.Height, 0));

            // Update visual transform cache, if any.
            SizeF visualResult = measureSize;

            if (visualTransformData != null)
            {
                // The pre-transform result is kept for ArrangeCore, which uses it as the minimum
                // arrange size.
                visualTransformData.UntransformedDS = visualResult;
            }

            bool sizeLargSetConstrainedSize = false;
            float width = measureSize.Width;
            float height = measureSize.Height;
            // Comparing against the original constraint, not the clamped one, means an infinite
            // constraint never counts as exceeded.
            if (width > availableSize.Width)
            {
                sizeLargSetConstrainedSize = true;
            }
            if (height > availableSize.Height)
            {
                sizeLargSetConstrainedSize = true;
            }


            SizeBox clippedSizeBox = this.UnclippedDesiredSize;
            // When the result exceeds the constraint, it is kept in the box for ArrangeCore. A
            // constraint of 100 by 50 and a result of 120 by 40 stores 120 by 40. Otherwise the
            // box is released, so a stale overflow cannot inflate a later arrange. The box is
            // reused in place to avoid allocating on each pass.
            if (sizeLargSetConstrainedSize || width < 0 || height < 0)
            {
                if (clippedSizeBox == null)
                {
                    clippedSizeBox = new SizeBox(visualResult);
                    this.UnclippedDesiredSize = clippedSizeBox;
                }
                else
                {
                    clippedSizeBox.Width = visualResult.Width;
                    clippedSizeBox.Height = visualResult.Height;
                }
            }
            else if (clippedSizeBox != null)
            {
                this.UnclippedDesiredSize = null;
            }

            // The returned size is not cut down to the constraint. Continuing the example,
            // DesiredSize also becomes 120 by 40.
            return new SizeF(Math.Max(0f, width), Math.Max(0f, height));
        }

        /// <summary>
        /// The measurement process is implemented in <see cref="MeasureOverride" />
        /// where child elements are specified to be measured. This is called by
        /// <see cref="MeasureCore" />, which is called by <see cref="Measure" /> when measure
        /// should be performed.
        /// </summary>
        /// <param name="availableSize">A SizeF value.</param>
        /// <returns>A SizeF object.</returns>
        protected virtual SizeF MeasureOverride(SizeF availableSize)
        {
            SizeF size = SizeF.Empty;

            // An auto-sized element reports the largest width and the largest height across its
            // children, each taken separately. Children of 30 by 10 and 20 by 25 give 30 by 25.
            // With no children the result is empty.
            if (AutoSize)
            {
                foreach (LayoutElement child in Children)
                {
                    child.Measure(availableSize);
                    SizeF desired = child.DesiredSize;

                    if (size.Width < desired.Width)
                    {
                        size.Width = desired.Width;
                    }

                    if (size.Height < desired.Height)
                    {
                        size.Height = desired.Height;
                    }
                }
            }
            else
            {
                // A fixed-size element still measures its children with the full constraint but
                // reports its own Size.
                foreach (LayoutElement child in Children)
                {
                    child.Measure(availableSize);
                }

                size = new SizeF(Size);
            }

            return size;
        }

        /// <summary>
        /// Called when the desired size of a child element has changed.
        /// </summary>
        /// <param name="child">The child that was modified.</param>
        protected virtual void OnChildDesiredSizeChanged(LayoutElement child)
        {
            // A change is passed on only when this element's measurement is currently valid and
            // auto-sized. An element that is already dirty will re-measure anyway, and a
            // fixed-size element cannot grow.
            if (this.IsMeasureValid && this.AutoSize)
            {
                this.InvalidateMeasure();
            }
        }

        #endregion

        #endregion

        #region Events

        private EventHandler parentChanging;
        private EventHandler parentChanged;

        /// <summary>
        /// Occurs when the parent of this element is about to change.
        /// </summary>
        public event EventHandler ParentChanging
        {
            add
            {
                EventHandler initialHandler = this.parentChanging;
                EventHandler currentHandler;

                // The subscription is combined lock-free. When another thread has replaced the
                // delegate between the read and CompareExchange, the loop retries against the
                // newer value, so no handler is lost.
                do
                {
                    currentHandler = initialHandler;
                    EventHandler combinedHandler = (EventHandler)MulticastDelegate.Combine(currentHandler, value);
                    initialHandler = Interlocked.CompareExchange<EventHandler>(ref this.parentChanging, combinedHandler, currentHandler);
                }
                while (initialHandler != currentHandler);
            }

            remove
            {
                EventHandler initialHandler = this.parentChanging;
                EventHandler currentHandler;

                // Removal uses the same compare-and-retry loop, so concurrent add and remove calls
                // do not overwrite each other.
                do
                {
                    currentHandler = initialHandler;
                    EventHandler reducedHandler = (EventHandler)MulticastDelegate.Remove(currentHandler, value);
                    initialHandler = Interlocked.CompareExchange<EventHandler>(ref this.parentChanging, reducedHandler, currentHandler);
                }
                while (initialHandler != currentHandler);
            }
        }

        /// <summary>
        /// Called when the <see cref="ParentChanging" /> event occurred.
        /// </summary>
        protected virtual void OnParentChanging()
        {
            // The field is read twice. A handler removed on another thread between the check and
            // the call can leave null in the field at the moment of invocation.
            if (this.parentChanging != null)
            {
                this.parentChanging(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Occurs when the parent of this element has changed.
        /// </summary>
        public event EventHandler ParentChanged
        {
            add
            {
                EventHandler initialHandler = this.parentChanged;
                EventHandler currentHandler;

                do
                {
                    currentHandler = initialHandler;
                    EventHandler combinedHandler = (EventHandler)MulticastDelegate.Combine(currentHandler, value);
                    initialHandler = Interlocked.CompareExchange<EventHandler>(ref this.parentChanged, combinedHandler, currentHandler);
                }
                while (initialHandler != currentHandler);
            }

            remove
            {
                EventHandler initialHandler = this.parentChanged;
                EventHandler currentHandler;

                do
                {
                    currentHandler = initialHandler;
                    EventHandler reducedHandler = (EventHandler)MulticastDelegate.Remove(currentHandler, value);
                    initialHandler = Interlocked.CompareExchange<EventHandler>(ref this.parentChanged, reducedHandler, currentHandler);
                }
                while (initialHandler != currentHandler);
            }
        }

        /// <summary>
        /// Called when the <see cref="ParentChanged" /> event occurred.
        /// </summary>
        protected virtual void OnParentChanged()
        {
            if (this.parentChanged != null)
            {
                this.parentChanged(this, EventArgs.Empty);
            }
        }
        #endregion
    }
}
    #endregion
