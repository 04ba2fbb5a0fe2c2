/*
 * Serves as the common base for document tree elements. Each element owns a child collection and
 * takes its parent and root document from its first layout box. When that box is created or
 * replaced, the element subscribes to the box's ParentChanged and sets Parent to the element
 * associated with the box's parent. The Parent setter applies a change at once through
 * SetNewParent, or, while the root document reports a structure change in progress, holds it in a
 * cached field until FlushCachedParent. Property changes invalidate measure or arrange of the
 * associated layout boxes, depending on each property's options flags.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Telerik.WinForms.Documents.DocumentStructure;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Model.Revisions;
#region Using Statements
using Telerik.WinControls;
#endregion

namespace Telerik.WinForms.Documents.Model
{
	/// <summary>
	/// An abstract base class for all elements in a document.
	/// </summary>
	public abstract class DocumentElement : RadObject
	{
		#region Fields

		/// <summary>
		/// The applied parent. It is read directly where callbacks must be avoided, while the
		/// Parent property may return a pending cached value instead.
		/// </summary>
		DocumentElement parent;
		/// <summary>
		/// Created once in the constructor with this element as owner; Children, DocumentElements
		/// and the base HierarchicalChildren all return this same collection.
		/// </summary>
		readonly DocumentElementCollection children;
		/// <summary>
		/// Created lazily by EnsureFirstLayoutBox. Both the parent and the root document are
		/// derived from this box, so while it is null GetRootDocument returns null.
		/// </summary>
		LayoutBox firstLayoutBox;
		/// <summary>
		/// Parent assigned while the root document's structure change was in progress. The Parent
		/// getter returns it ahead of parent until FlushCachedParent applies it, or until a direct
		/// assignment of a different parent clears it.
		/// </summary>
		DocumentElement cachedParent;
		/// <summary>
		/// Backing value for the obsolete DefaultStyleSettings, filled from the parent on first
		/// read.
		/// </summary>
		StyleDefinition defaultSettings;

		/// <summary>
		/// Used by CanHaveChildOfType to limit enumeration below paragraphs to inline types.
		/// </summary>
		static readonly Type ParagraphType = typeof(Paragraph);
		static readonly Type InlineType = typeof(Inline);

		#endregion

		#region Events

		internal event EventHandler Removed;
		/// <summary>
		/// Raised through CallOnRemoved; handlers receive empty event args.
		/// </summary>
		protected virtual void OnRemoved()
		{
			if (this.Removed != null)
			{
				this.Removed(this, EventArgs.Empty);
			}
		}

		public event EventHandler StyleChanging;
		protected internal virtual void OnStyleChanging()
		{
			if (this.StyleChanging != null)
			{
				this.StyleChanging(this, EventArgs.Empty);
			}
		}

		public event EventHandler StyleChanged;
		protected internal virtual void OnStyleChanged()
		{
			if (this.StyleChanged != null)
			{
				this.StyleChanged(this, EventArgs.Empty);
			}
		}

		public event StylePropertyChangeEventHandler StylePropertyChanged;
		protected internal virtual void OnStylePropertyChanged(StylePropertyChangeEventArgs args)
		{
			if (this.StylePropertyChanged != null)
			{
				this.StylePropertyChanged(this, args);
			}
		}

		/// <summary>
		/// OnParentChanged calls this after the parent field changes, and OnParentChanging detaches
		/// the same three handlers beforehand, so subscriptions move from the old parent to the new
		/// one.
		/// </summary>
		private void AttachToParentEvents()
		{
			if (this.Parent != null)
			{
				this.Parent.StyleChanging += this.Parent_StyleChanging;
				this.Parent.StyleChanged += this.Parent_StyleChanged;
				this.Parent.StylePropertyChanged += this.Parent_StylePropertyChanged;
			}
		}

		private void DetachFromParentEvents()
		{
			if (this.Parent != null)
			{
				this.Parent.StyleChanging -= this.Parent_StyleChanging;
				this.Parent.StyleChanged -= this.Parent_StyleChanged;
				this.Parent.StylePropertyChanged -= this.Parent_StylePropertyChanged;
			}
		}

		/// <summary>
		/// The parent's style notifications are forwarded to this element's properties; the
		/// property-change variant passes the definition and the old value, but not the new value.
		/// </summary>
		private void Parent_StyleChanging(object sender, EventArgs e)
		{
			this.Properties.ParentStyleChangingCallback();
		}

		private void Parent_StyleChanged(object sender, EventArgs e)
		{
			this.Properties.ParentStyleChangedCallback();
		}

		private void Parent_StylePropertyChanged(object sender, StylePropertyChangeEventArgs args)
		{
			this.Properties.ParentStylePropertyChangedCallback(args.PropertyDefinition, args.OldValue);
		}

		/// <summary>
		/// Holds the parent from before the latest change;
		/// RaiseRadDocumentAddRemoveDocumentElementEvents compares it with the new parent to tell
		/// an addition from a removal.
		/// </summary>
		DocumentElement oldParent;
		public event EventHandler ParentChanging;
		/// <summary>
		/// Runs before the parent field is reassigned: handlers are detached from the still-current
		/// parent, and that parent is saved to oldParent. Doing this after the assignment would
		/// unsubscribe from the wrong element.
		/// </summary>
		protected virtual void OnParentChanging()
		{
			this.DetachFromParentEvents();
			this.oldParent = this.parent;
			this.Properties.ParentChangingCallback();
			if (this.ParentChanging != null)
			{
				this.ParentChanging(this, EventArgs.Empty);
			}
		}

		public event EventHandler ParentChanged;
		/// <summary>
		/// Runs after the assignment, so callbacks and new subscriptions see the new parent; the
		/// document add or remove event is raised last, after the ParentChanged handlers.
		/// </summary>
		protected virtual void OnParentChanged()
		{
			this.Properties.ParentChangedCallback();
			this.AttachToParentEvents();
			if (this.ParentChanged != null)
			{
				this.ParentChanged(this, EventArgs.Empty);
			}

			this.RaiseRadDocumentAddRemoveDocumentElementEvents();
		}

		/// <summary>
		/// Recurses through every descendant, because a subtree entering another document changes
		/// the root for all of them; OnDocumentChanging notifies only this element.
		/// </summary>
		private void OnDocumentChanged()
		{
			this.Properties.DocumentChangedCallback();
			foreach (DocumentElement child in this.Children)
			{
				child.OnDocumentChanged();
			}
		}

		private void OnDocumentChanging()
		{
			this.Properties.DocumentChangingCallback();
		}

		/// <summary>
		/// A null old parent means the element was attached, so the new root document gets an added
		/// event. A non-null old parent with a null new parent means it was detached, so the old
		/// parent's root document gets a removed event. Moving between two non-null parents raises
		/// neither event.
		/// </summary>
		private void RaiseRadDocumentAddRemoveDocumentElementEvents()
		{
			// underlying field to avoid callbacks
			if (this.oldParent == null)
			{
				RadDocument root = this.parent.GetRootDocument();
				if (root != null)
				{
					root.RaiseDocumentElementAdded(this);
				}
			}
			else
			{
				if (this.parent == null)
				{
					RadDocument root = this.oldParent.GetRootDocument();
					if (root != null)
					{
						root.RaiseDocumentElementRemoved(this);
					}
				}
			}
		}

		/// <summary>
		/// Backing delegate for PropertyValueChanged, invoked directly by OnPropertyValueChanged.
		/// </summary>
		StylePropertyChangeEventHandler propertyValueChanged;
		public event StylePropertyChangeEventHandler PropertyValueChanged
		{
			add
			{
				this.propertyValueChanged += value;
			}

			remove
			{
				this.propertyValueChanged -= value;
			}
		}

		/// <summary>
		/// Passes a null definition, so no layout invalidation happens and handlers receive args
		/// with a null PropertyDefinition.
		/// </summary>
		internal virtual void OnPropertyValueChanged(object oldValue, object newValue)
		{
			this.OnPropertyValueChanged(null, oldValue, newValue);
		}

		/// <summary>
		/// Options are flags and are tested separately: a definition with both AffectsMeasure and
		/// AffectsArrange invalidates both, while one with AffectsMeasure only skips the arrange
		/// step. Handlers are notified after the invalidation.
		/// </summary>
		internal virtual void OnPropertyValueChanged(IStylePropertyDefinition propertyDefinition, object oldValue, object newValue)
		{
			if (propertyDefinition != null)
			{
				if ((propertyDefinition.PropertyOptions & StylePropertyOptions.AffectsMeasure) == StylePropertyOptions.AffectsMeasure)
				{
					this.InvalidateAssociatedBoxesMeasureOnPropertyChange();
				}

				if ((propertyDefinition.PropertyOptions & StylePropertyOptions.AffectsArrange) == StylePropertyOptions.AffectsArrange)
				{
					this.InvalidateAssociatedBoxesArrange();
				}
			}

			if (this.propertyValueChanged != null)
			{
				this.propertyValueChanged(this, new StylePropertyChangeEventArgs(propertyDefinition, oldValue, newValue));
			}
		}

		/// <summary>
		/// Detached elements other than a RadDocument return early. Otherwise the path depends on
		/// whether the root document's layout is currently being measured.
		/// </summary>
		private void InvalidateAssociatedBoxesMeasureOnPropertyChange()
		{
			// do nothing if this is not in the document tree - optimization
			if (!(this is RadDocument) && this.Parent == null)
			{
				return;
			}

			// GetRootDocument goes through the first layout box and can return null, in which case
			// the ordinary invalidation path runs.
			RadDocument document = this.GetRootDocument();
			if (document != null && document.DocumentLayoutBox.IsMeasureInProgress)
			{
				this.InvalidateAssociatedBoxesMeasureWhileDocumentIsInMeasure();
				return;
			}

			this.InvalidateAssociatedBoxesMeasure();
		}

		/// <summary>
		/// During an active measure pass, only the first box propagates its invalidation up to the
		/// root. The remaining boxes are invalidated locally, and span boxes also discard their
		/// measured text. With three boxes, the first invalidates up to the root, and the second
		/// and third invalidate only themselves.
		/// </summary>
		private void InvalidateAssociatedBoxesMeasureWhileDocumentIsInMeasure()
		{
			bool isFirstBox = true;
			foreach (LayoutBox box in this.GetAssociatedLayoutBoxes())
			{
				if (isFirstBox)
				{
					box.InvalidateMeasureUpToTheRoot();
					isFirstBox = false;
				}
				else
				{
					box.InvalidateMeasure();
					if (box is SpanLayoutBox)
					{
						((SpanLayoutBox)box).InvalidateTextMeasure();
					}
				}
			}
		}
		#endregion

		#region Abstract Methods
		/// <summary>
		/// Subclasses supply a blank instance of their own type for copying, their own local-value
		/// copy, and their layout box; the collection argument may be null, as the parameterless
		/// CreateLayoutBox passes.
		/// </summary>
		protected abstract DocumentElement CreateNewElementInstance();
		protected abstract void CopyPropertiesFromOverride(DocumentElement fromElement);
		public abstract LayoutBox CreateLayoutBox(DocumentStructureCollection documentCollection);
		#endregion
		/// <summary>
		/// Position among the parent's children, assigned by the parent's UpdateChildIndexes; it
		/// can be stale after a measure invalidation until that method runs again.
		/// </summary>
		public int ChildIndex
		{
			get;
			internal set;
		}

		#region Style
		public bool HasStyle
		{
			get
			{
				return this.Style != null;
			}
		}

		/// <summary>
		/// Stored in the properties object, as are StyleName and RealStyleName below.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public virtual StyleDefinition Style
		{
			get
			{
				return this.Properties.Style;
			}
			set
			{
				this.Properties.Style = value;
			}
		}
		internal string RealStyleName
		{
			get
			{
				return this.Properties.RealStyleName;
			}
		}
		[XamlSerializable("")]
		public string StyleName
		{
			get
			{
				return this.Properties.StyleName;
			}
			set
			{
				this.Properties.StyleName = value;
			}
		}
		#endregion

		[XamlSerializable("")]
		public virtual string Tag
		{
			get;
			set;
		}

		/// <summary>
		/// On first read with no value set, this copies the parent's settings into the field. Later
		/// reads return the copied value even if the parent's settings change, until the internal
		/// setter replaces it.
		/// </summary>
		[Obsolete("Use RadDocument's Style property instead.")]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[Browsable(false)]
		public virtual StyleDefinition DefaultStyleSettings
		{
			get
			{
				if (this.defaultSettings == null && this.parent != null && this.parent.DefaultStyleSettings != null)
				{
					this.defaultSettings = this.parent.DefaultStyleSettings;
				}
				return this.defaultSettings;
			}
			internal set
			{
				if (this.defaultSettings != value)
				{
					this.defaultSettings = value;
				}
			}
		}

		[EditorBrowsable(EditorBrowsableState.Advanced)]
		public LayoutBox FirstLayoutBox
		{
			get
			{
				this.EnsureFirstLayoutBox();
				return this.firstLayoutBox;
			}
			internal set
			{
				if(this.firstLayoutBox != value)
				{
					this.DeattachFromParentBoxChangeEvents();
					this.firstLayoutBox = value;
					this.AttachToParentBoxChangeEvents();
				}
			}
		}

		/// <summary>
		/// Walks all associated boxes to reach the last one, and returns null when no box has been
		/// created.
		/// </summary>
		[EditorBrowsable(EditorBrowsableState.Never)]
		public LayoutBox LastLayoutBox
		{
			get
			{
				return this.GetAssociatedLayoutBoxes().LastOrDefault();
			}
		}

		/// <summary>
		/// Tests the field without creating a box, unlike FirstLayoutBox.
		/// </summary>
		protected bool IsFirstLayoutBoxInitialized
		{
			get
			{
				return this.firstLayoutBox != null;
			}
		}

		/// <summary>
		/// Cleared by OnInvalidateMeasure and set by UpdateChildIndexes, which skips renumbering
		/// while this is true.
		/// </summary>
		bool areChildIndexesValid;
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		protected DocumentElementCollection DocumentElements
		{
			get
			{
				return this.children;
			}
		}

		/// <summary>
		/// Gets the visual parent <see cref="DocumentElement"/> of the current instance.
		/// </summary>
		public DocumentElement Parent
		{
			// A pending cached parent takes precedence over the applied one.
			get
			{
				if (this.cachedParent != null)
				{
					return this.cachedParent;
				}

				return this.parent;
			}
			internal set
			{
				// The root document is taken from the layout box before the change; with no
				// document, the change is applied immediately.
				RadDocument oldDocument = this.GetRootDocument();

				bool isNotInDocumentChange;

				if (oldDocument != null)
				{
					isNotInDocumentChange = !oldDocument.StructureChangeInProgress;
				}
				else
				{
					isNotInDocumentChange = true;
				}

				if (isNotInDocumentChange)
				{
					// Assigning the already-applied parent does nothing, and any pending cached
					// value is left in place.
					if (this.parent != value)
					{
						this.cachedParent = null;
						this.SetNewParent(value);
					}
				}
				else
				{
					// While a structure change is in progress, the new parent is only remembered;
					// no events or callbacks fire until FlushCachedParent.
					this.cachedParent = value;
				}		
			}
		}

		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		public DocumentElementCollection Children
		{
			get
			{
				return this.children;
			}
		}

		/// <summary>
		/// Overridable; the base returns the same collection as Children.
		/// </summary>
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
		internal virtual IEnumerable<DocumentElement> HierarchicalChildren
		{
			get
			{
				return this.children;
			}
		}

		/// <summary>
		/// Gets the visual prevSibling <see cref="DocumentElement"/> of the current instance in the parent element.
		/// </summary>
		public DocumentElement PreviousSibling
		{
			// Starts at the first layout box and steps backward through same-level boxes until one
			// belongs to another element, so boxes of this element are skipped. Returns null when
			// there is no layout box or no such box is found.
			get
			{
				LayoutBox firstBox = this.FirstLayoutBox;
				DocumentElement thisDocumentElement = this;
				if (firstBox == null)
				{
					return null;
				}

				LayoutBox currentBox = firstBox;
				while (currentBox != null)
				{
					if (thisDocumentElement != currentBox.AssociatedDocumentElement)
					{
						return currentBox.AssociatedDocumentElement;
					}
					currentBox = DocumentStructureCollection.GetPreviousSiblingForDocumentElementOnSamelevel(currentBox, null);
				}

				return null;
			}
		}

		/// <summary>
		/// Gets the visual nextSibling <see cref="DocumentElement"/> of the current instance in the parent element.
		/// </summary>
		public DocumentElement NextSibling
		{
			// Mirrors PreviousSibling, stepping forward through same-level boxes from the first
			// layout box until one belongs to another element.
			get
			{
				LayoutBox firstBox = this.FirstLayoutBox;
				DocumentElement thisDocumentElement = this;
				if (firstBox == null)
				{
					return null;
				}

				LayoutBox currentBox = firstBox;
				while (currentBox != null)
				{
					if (thisDocumentElement != currentBox.AssociatedDocumentElement)
					{
						return currentBox.AssociatedDocumentElement;
					}
					currentBox = DocumentStructureCollection.GetNextSiblingForDocumentElementOnSameLevel(currentBox, null);
				}

				return null;
			}
		}

		/// <summary>
		/// Gets or sets the cursor 
		/// to show over specific element
		/// </summary>
		public virtual System.Windows.Forms.Cursor Cursor
		{
			get;
			set;
		}

		/// <summary>
		/// False in the base. When a subclass returns true, CopyPropertiesFrom also transfers
		/// StyleName, and CreateExactCopy also transfers the Style instance.
		/// </summary>
		internal virtual bool UseStyleToEvaluateProperties
		{
			get
			{
				return false;
			}
		}

		/// <summary>
		/// The base uses a shared empty properties instance; subclasses that carry style properties
		/// can override this.
		/// </summary>
		internal virtual DocumentElementPropertiesBase Properties
		{
			get
			{
				return EmptyDocumentElementProperties.Instance;
			}
		}

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[XamlCompositePropertySerializable]
		public DocumentElementPropertiesBase OriginalProperties
		{
			get
			{
				return this.Properties.OriginalProperties;
			}
			// After storing, the value read back from Properties is given this element as its
			// owner when it is not null.
			set
			{
				this.Properties.OriginalProperties = value;
				if (this.Properties.OriginalProperties != null)
				{
					this.Properties.OriginalProperties.SetDocumentElementOwner(this);
				}
			}
		}

		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		[XamlCompositePropertySerializable]
		public RevisionInfo RevisionInfo
		{
			get
			{
				return this.Properties.RevisionInfo;
			}
			set
			{
				this.Properties.RevisionInfo = value;
			}
		}

		#region Construction

		/// <summary>
		/// The default cursor is the text I-beam, which can be replaced through the virtual Cursor
		/// property.
		/// </summary>
		protected DocumentElement()
		{
			this.children = new DocumentElementCollection(this);
			this.Cursor = System.Windows.Forms.Cursors.IBeam;
		}

		#endregion
		#region Methods

		/// <summary>
		/// Gets the value of the specified property
		/// </summary>
		public StylePropertyBase GetStyleProperty(IStylePropertyDefinition propertyDefinition)
		{
			return this.Properties.GetStyleProperty(propertyDefinition);
		}

		/// <summary>
		/// Gets the value of the specified property. Returns null if the proprety is not found.
		/// </summary>		
		public StylePropertyBase GetStyleProperty(string propertyName)
		{
			return this.Properties.GetStyleProperty(propertyName);
		}

		/// <summary>
		/// Below a paragraph, only inline content is searched: the request passes if the child type
		/// is Inline or derives from it, or is a base type of Inline such as DocumentElement. Any
		/// other parent type allows every type.
		/// </summary>
		private static bool CanHaveChildOfType(Type parentType, Type childType)
		{
			if (ParagraphType.IsAssignableFrom(parentType))
			{
				return InlineType.IsAssignableFrom(childType) || childType.IsAssignableFrom(InlineType);
			}

			return true;
		}

		/// <summary>
		/// Enumerates all <see cref="DocumentElement"/> children of the current instance which are of type <see cref="T"/>.
		/// </summary>
		public IEnumerable<T> EnumerateChildrenOfType<T>() where T : DocumentElement
		{
			// Pre-order: the element yields itself first when it matches, then each child's
			// subtree in collection order. For example, asking a Paragraph for Paragraph yields
			// the paragraph and stops, because CanHaveChildOfType rejects that type below a
			// paragraph.
			if (this is T)
			{
				yield return (T)this;
			}

			if (!DocumentElement.CanHaveChildOfType(this.GetType(), typeof(T)))
			{
				yield break;
			}

			foreach (DocumentElement element in this.Children)
			{
				foreach (T elementInElement in element.EnumerateChildrenOfType<T>())
				{
					yield return elementInElement;
				}
			}
		}

		/// <summary>
		/// Recursively looks up the parent chain and returns the first ancestor of the requested type.
		/// </summary>
		/// <typeparam name="T">The type of the requested document element.</typeparam>
		/// <returns>The first ancestor of the requested type or null if no element of that type has been found.</returns>
		public T GetParentOfType<T>() where T : DocumentElement
		{
			// Walks up through Parent, which includes a pending cached parent, and returns null at
			// the top; this element itself is never tested.
			if (this.Parent == null)
			{
				return default(T);
			}

			if (this.Parent is T)
			{
				return (T)this.Parent;
			}

			return Parent.GetParentOfType<T>();
		}

		/// <summary>
		/// Detaches the current DocumentElement from the document model tree.
		/// </summary>
		internal void Remove()
		{
			// Requires a non-null Parent; the parent's child collection performs the detach.
			this.Parent.Children.Remove(this);
		}

		/// <summary>
		/// Passes a null structure collection; EnsureFirstLayoutBox uses this overload.
		/// </summary>
		protected LayoutBox CreateLayoutBox()
		{
			return this.CreateLayoutBox(null);
		}

		/// <summary>
		/// Applies the cached parent, if any, as the new parent of the current DocumentElement.
		/// </summary>
		internal void FlushCachedParent()
		{
			// The cache is cleared before SetNewParent, so the Parent getter reports the applied
			// parent during the change callbacks.
			if (cachedParent != null)
			{
				DocumentElement newParent = this.cachedParent;
				cachedParent = null;
				this.SetNewParent(newParent);
			}
		}

		/// <summary>
		/// Both root documents are computed before anything changes. The changing notification
		/// fires only when leaving a document and the changed notification only when entering one;
		/// moving within one document fires neither.
		/// </summary>
		private void SetNewParent(DocumentElement newParent)
		{
			if (this.parent != newParent)
			{
				DocumentElement oldParent = this.parent;
				RadDocument oldDocument = oldParent == null ? null : oldParent.GetRootDocument();
				RadDocument newDocument = newParent == null ? null : newParent.GetRootDocument();

				this.CheckForRootDocumentChanging(oldDocument, newDocument);

				this.OnParentChanging();

				this.parent = newParent;

				this.OnParentChanged();

				this.CheckForRootDocumentChanged(oldDocument, newDocument);
			}
		}

		/// <summary>
		/// For example, moving from a detached tree into a document calls only OnDocumentChanged,
		/// while moving from one document to another calls both the changing and the changed step.
		/// </summary>
		private void CheckForRootDocumentChanged(RadDocument oldDocument, RadDocument newDocument)
		{
			if (newDocument != null && oldDocument != newDocument)
			{
				this.OnDocumentChanged();
			}
		}

		private void CheckForRootDocumentChanging(RadDocument oldDocument, RadDocument newDocument)
		{
			if (oldDocument != null && oldDocument != newDocument)
			{
				this.OnDocumentChanging();
			}
		}

		/// <summary>
		/// Compares local values only, through the properties objects; other must not be null.
		/// </summary>
		internal bool HasSameLocalValues(DocumentElement other)
		{
			return this.Properties.HasSameLocalValues(other.Properties);
		}

		/// <summary>
		/// Copy all formatting from element to this element. Also copies the element's style. This method overrides all local values this element has with values of the passed element.
		/// </summary> 
		internal void CreateExactCopy(DocumentElement fromElement)
		{
			// Unlike CopyPropertiesFrom, every style property is cleared first, so values set only
			// on this element do not survive the copy.
			if (fromElement == null)
			{
				throw new NullReferenceException("FromElement must not be null.");
			}

			foreach (StylePropertyBase property in this.Properties.StyleProperties)
			{
				property.ClearValue();
			}

			this.CopyPropertiesFrom(fromElement);

			if (this.UseStyleToEvaluateProperties)
			{
				this.Style = fromElement.Style;
			}
		}

		/// <summary>
		/// Copies all local values from element to this element. This method does not override local values that this element already has.
		/// </summary> 
		public void CopyPropertiesFrom(DocumentElement fromElement)
		{
			if (fromElement == null)
			{
				throw new NullReferenceException("FromElement must not be null.");
			}

			if (object.ReferenceEquals(fromElement, this))
			{
				throw new InvalidOperationException("Cannot copy properties to element itself.");
			}

			// StyleName is copied only for style-evaluated elements. Tag is always copied, and
			// then the subclass override copies the rest.
			if (this.UseStyleToEvaluateProperties)
			{
				this.StyleName = fromElement.StyleName;
			}

			this.Tag = fromElement.Tag;

			this.CopyPropertiesFromOverride(fromElement);
		}

		/// <summary>
		/// Copies local values for the styled properties from fromStyle to this element and saves the style name on the current element.
		/// </summary> 
		public void CopyPropertiesFromStyle(StyleDefinition style)
		{
			// A null value from the style is skipped, which leaves that property unchanged. Each
			// non-null value is set through SetValue, and the style's name is recorded after the
			// loop.
			foreach (StylePropertyBase property in this.Properties.StyleProperties)
			{
				object value = style.GetPropertyValue(property.PropertyDefinition, null);
				if (value != null)
				{
					property.SetValue(value);
				}
			}
			this.StyleName = style.CurrentStyleName;
		}

		/// <summary>
		/// Returns a new StyleDefinition instance, which contains all explicitly set properties of the current DocumentElement.
		/// </summary>
		public StyleDefinition ExtractStyleFromProperties()
		{
			// Takes each property's value regardless of its value source, unlike
			// ExtractStyleFromLocalProperties.
			StyleDefinition style = new StyleDefinition(this);
			foreach (StylePropertyBase stylePropertyBase in this.Properties.StyleProperties)
			{
				style.SetPropertyValue(stylePropertyBase.PropertyDefinition, stylePropertyBase.GetValueAsObject(null));
			}
			style.CurrentStyleName = this.StyleName;
			return style;
		}

		/// <summary>
		/// Copies only properties whose ValueSource is Local. When StyleName is null or empty, the
		/// name falls back to the current Style's name; if both are missing, the style keeps the
		/// name the StyleDefinition constructor gave it.
		/// </summary>
		public StyleDefinition ExtractStyleFromLocalProperties()
		{
			StyleDefinition style = new StyleDefinition(this);
			foreach (StylePropertyBase stylePropertyBase in this.Properties.StyleProperties)
			{
				if (stylePropertyBase.ValueSource == RadValueSource.Local)
				{
					style.SetPropertyValue(stylePropertyBase.PropertyDefinition, stylePropertyBase.GetValueAsObject(null));
				}
			}
			if (!string.IsNullOrEmpty(this.StyleName))
			{
				style.CurrentStyleName = this.StyleName;
			}
			else
			{
				if (this.Style != null)
				{
					style.CurrentStyleName = this.Style.CurrentStyleName;
				}
			}
			return style;
		}
		
		/// <summary>
		/// Each associated box propagates its arrange invalidation up to the root.
		/// </summary>
		protected void InvalidateAssociatedBoxesArrange()
		{
			// do nothing if this is not in the document tree - optimization
			if (!(this is RadDocument) && this.Parent == null)
			{
				return;
			}

			foreach (LayoutBox box in this.GetAssociatedLayoutBoxes())
			{
				box.InvalidateArrangeUpToTheRoot();
			}
		}

		protected void InvalidateAssociatedBoxesMeasure()
		{
			// do nothing if this is not in the document tree - optimization
			if (!(this is RadDocument) && this.Parent == null)
			{
				return;
			}

			foreach (LayoutBox box in this.GetAssociatedLayoutBoxes())
			{
				box.InvalidateMeasureUpToTheRoot();
			}
		}

		/// <summary>
		/// Invalidates both measure and arrange of every associated box up to the root, whether or
		/// not a measure pass is running.
		/// </summary>
		public void InvalidateAssociatedBoxesLayout()
		{
			// do nothing if this is not in the document tree - optimization
			if (!(this is RadDocument) && this.Parent == null)
			{
				return;
			}

			foreach (LayoutBox box in this.GetAssociatedLayoutBoxes())
			{
				box.InvalidateMeasureUpToTheRoot();
				box.InvalidateArrangeUpToTheRoot();
			}
		}

		/// <summary>
		/// Yields nothing until a first box exists and does not create one. From the first box, it
		/// follows GetNextAssociatedLayoutBox for as long as the boxes still belong to this
		/// element.
		/// </summary>
		public IEnumerable<LayoutBox> GetAssociatedLayoutBoxes()
		{
			if (this.IsFirstLayoutBoxInitialized)
			{
				LayoutBox currentBox = this.FirstLayoutBox;
				while (currentBox != null && currentBox.AssociatedDocumentElement == this)
				{
					yield return currentBox;
					currentBox = DocumentStructureCollection.GetNextAssociatedLayoutBox(currentBox, this);
				}
			}
		}

		internal void CallOnRemoved()
		{
			this.OnRemoved();
		}
		/// <summary>
		/// Creates the box once and subscribes to its parent changes, which also sets Parent from
		/// the box's parent, so creating the box can attach the element to a parent.
		/// </summary>
		internal void EnsureFirstLayoutBox()
		{
			if (this.firstLayoutBox == null)
			{
				this.firstLayoutBox = this.CreateLayoutBox();
				this.AttachToParentBoxChangeEvents();
			}
		}

		/// <summary>
		/// With a box, Parent follows the element of the box's parent; with no box, Parent is set
		/// to null.
		/// </summary>
		private void AttachToParentBoxChangeEvents()
		{
			if (this.firstLayoutBox != null)
			{
				this.firstLayoutBox.ParentChanged += this.FirstLayoutBox_ParentChanged;
				this.UpdateParent();
			}
			else
			{
				this.Parent = null;
			}
		}

		private void DeattachFromParentBoxChangeEvents()
		{
			if (this.firstLayoutBox != null)
			{
				this.firstLayoutBox.ParentChanged -= this.FirstLayoutBox_ParentChanged;
			}
		}

		private void FirstLayoutBox_ParentChanged(object sender, EventArgs e)
		{
			this.UpdateParent();
		}

		/// <summary>
		/// A box without a parent leaves Parent unchanged.
		/// </summary>
		private void UpdateParent()
		{
			if (this.firstLayoutBox != null && this.firstLayoutBox.Parent != null)
			{
				DocumentElement newParent = this.firstLayoutBox.Parent.AssociatedDocumentElement;
				this.Parent = newParent;
			}
		}

		/// <summary>
		/// Returns a copy of the current object without its child elements.
		/// </summary>
		internal DocumentElement CreateElementCopy()
		{
			// The fresh instance comes from the subclass, and only properties are copied onto it;
			// children are not.
			DocumentElement documentElement = this.CreateNewElementInstance();
			documentElement.CopyPropertiesFrom(this);
			return documentElement;
		}


		/// <summary>
		/// Searches for the first document in the document tree, of which the current instance is a child.
		/// </summary>
		/// <returns>The RadDocument or null if no RadDocument exists in the document tree hierarchy.</returns>
		public RadDocument GetRootDocument()
		{
			// Depends on the layout box rather than the Parent chain, so an element whose box was
			// never created reports no document even if Parent is set.
			if (this.firstLayoutBox == null)
			{
				return null;
			}
			return this.firstLayoutBox.GetRootDocument();
		}

		private static DocumentElement CreateShallowCopy(DocumentElement documentElement)
		{
			DocumentElement newDocumentElement = documentElement.CreateElementCopy();
			newDocumentElement.CopyPropertiesFrom(documentElement);

			// Inline copies also receive the source's content through CopyContentFrom.
			if (newDocumentElement is Inline)
			{
				((Inline)newDocumentElement).CopyContentFrom((Inline)documentElement);
			}

			return newDocumentElement;
		}

		/// <summary>
		/// Recurses through the virtual CreateShallowCopy and CreateDeepCopy, so subclass overrides
		/// apply at every level; copied children are added to the copy in source order.
		/// </summary>
		private static DocumentElement CreateDeepCopy(DocumentElement root)
		{
			DocumentElement rootCopy = root.CreateShallowCopy();

			foreach (DocumentElement child in root.Children)
			{
				DocumentElement childCopy = child.CreateDeepCopy();
				rootCopy.Children.Add(childCopy);
			}

			return rootCopy;
		}

		/// <summary>
		/// Provides a deep copy of the current DocumentElement, which includes all local properties but exclude RadDocument other than the copy's first child. The copy isn't added to the document tree hierarchy and does not contain style instance.
		/// </summary>
		/// <returns>The deep copy of the document element.</returns>
		public virtual DocumentElement CreateDeepCopy()
		{
			DocumentElement documentElement = DocumentElement.CreateDeepCopy(this);
			return documentElement;
		}

		/// <summary>
		/// Provides a shallow copy of the current DocumentElement, which includes only the local properties without child elements of the current document element. The copy isn't added to the document tree hierarchy and does not contain style instance.
		/// </summary>
		/// <returns>The shallow copy of the document element.</returns>
		public virtual DocumentElement CreateShallowCopy()
		{
			DocumentElement documentElement = DocumentElement.CreateShallowCopy(this);
			return documentElement;
		}

		internal void SaveOriginalProperties(RevisionInfo info)
		{
			Properties.SaveOriginalProperties(info);
		}

		internal virtual void ClearRevisionInfo()
		{
			Properties.ClearRevisionInfo();
		}

		/// <summary>
		/// A definition for which the element has no property is ignored without error.
		/// </summary>
		internal void SetPropertyValue(IStylePropertyDefinition propertyDefinition, object value)
		{
			StylePropertyBase stylePropertyBase = this.GetStyleProperty(propertyDefinition);
			if (stylePropertyBase != null)
			{
				stylePropertyBase.SetValue(value);
			}
		}

		/// <summary>
		/// Returns null both for a missing property and for a value whose source is not local, so
		/// callers cannot tell the two apart.
		/// </summary>
		internal object GetLocalPropertyValue(IStylePropertyDefinition propertyDefinition)
		{
			StylePropertyBase stylePropertyBase = this.GetStyleProperty(propertyDefinition);
			if (stylePropertyBase != null && stylePropertyBase.ValueSource == RadValueSource.Local)
			{
				return stylePropertyBase.GetValueAsObject(null);
			}
			return null;
		}

		public RadValueSource GetPropertyValueSource(IStylePropertyDefinition propertyDefinition)
		{
			StylePropertyBase stylePropertyBase = this.GetStyleProperty(propertyDefinition);		   
			return stylePropertyBase.ValueSource;            
		}

		/// <summary>
		/// A missing property is ignored.
		/// </summary>
		public void ClearValue(IStylePropertyDefinition propertyDefinition)
		{
			StylePropertyBase stylePropertyBase = this.Properties.GetStyleProperty(propertyDefinition);
			if (stylePropertyBase != null)
			{
				stylePropertyBase.ClearValue();
			}
		}

		#region Child Indexes

		/// <summary>
		/// A measure invalidation marks this element's child numbering as stale; the actual
		/// renumbering waits for UpdateChildIndexes.
		/// </summary>
		internal virtual void OnInvalidateMeasure()
		{
			this.InvalidateChildIndexes();
		}

		private void InvalidateChildIndexes()
		{
			this.areChildIndexesValid = false;
		}

		/// <summary>
		/// Renumbers children from zero in collection order and recurses into each child, so
		/// children A, B and C get 0, 1 and 2. A valid flag returns early, so descendants of a
		/// valid element are not revisited even if their own flags are stale.
		/// </summary>
		internal void UpdateChildIndexes()
		{
			if (this.areChildIndexesValid)
			{
				return;
			}

			int i = 0;
			foreach (DocumentElement child in this.children)
			{
                child.ChildIndex = i++;
                child.UpdateChildIndexes();
			}

			this.areChildIndexesValid = true;
		}
		#endregion
		#endregion
	}
}
