/*
 * Stores and resolves one style property value for a properties container that belongs to a
 * document element or to a style definition. StylePropertyBase is the untyped surface that other
 * model code calls, including paired Changing and Changed notifications. StyleProperty<TValue,
 * TPropertyContainer> implements it with a local value, a cached evaluated value and the source
 * that value came from. Reads go through GetValue, which picks the element or style path and
 * caches the result. Writes and notifications end in CheckForValueChange, which drops the cache,
 * re-evaluates and reports a real change to the owning element or style.
 */
using System;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Styles
{
    public abstract class StylePropertyBase
    {                
        public abstract IStylePropertyDefinition PropertyDefinition { get; }
        public abstract RadValueSource ValueSource { get; }

        public abstract void ClearValue();

        public abstract bool HasLocalValue();
        
        /// <summary>
        /// StyleProperty's override ignores the caller argument and returns GetValue.
        /// </summary>
        internal abstract object GetValueAsObject(DocumentElement initialValueEvaluationCaller = null);

        internal abstract object GetValueOrDefaultAsObject();
        
        internal abstract void SetValue(object value);

        internal abstract void ParentChangingCallback();

        internal abstract void ParentChangedCallback();

        internal abstract void ParentStylePropertyChangedCallback(IStylePropertyDefinition propertyDefinition, object oldValue);

        internal abstract void ParentStyleChangingCallback();

        internal abstract void ParentStyleChangedCallback();

        internal abstract void LinkedStyleChangingCallback();

        internal abstract void LinkedStyleChangedCallback();

        internal abstract void LinkedStylePropertyValueChangedCallback(IStylePropertyDefinition propertyDefinition, object oldValue);

        internal abstract void StyleChangingCallback();

        internal abstract void StyleChangedCallback();

        internal abstract void StylePropertyValueChangingCallback(IStylePropertyDefinition propertyDefinition);

        internal abstract void StylePropertyValueChangedCallback(IStylePropertyDefinition propertyDefinition);

        internal abstract void DocumentChangedCallback();

        /// <summary>
        /// Unlike the other callbacks, this one is not abstract; it does nothing unless a subclass
        /// overrides it, as ListIdProperty does.
        /// </summary>
        internal virtual void DocumentChangingCallback()
        {
        }

        internal abstract bool ShouldExport();
    }

    public class StyleProperty<TValue, TPropertyContainer> : StylePropertyBase
        where TPropertyContainer : DocumentElementPropertiesBase
    {
        #region Fields

        /// <summary>
        /// True while lastEvaluatedValue is the current result. After construction only
        /// InvalidateValueCache clears it, and both evaluation paths set it in a finally block.
        /// </summary>
        private bool isValueCacheVaild;
        private readonly StylePropertyDefinition<TValue, TPropertyContainer> propertyDefinition;
        /// <summary>
        /// A null here means no local value, both for HasLocalValue and for the two evaluation
        /// paths. For a non-nullable TValue, these null checks could never hold.
        /// </summary>
        private TValue localValue;
        private TValue lastEvaluatedValue;
        private readonly TPropertyContainer propertyContainer;
        private RadValueSource valueSource;
        /// <summary>
        /// Records whether the last evaluation gave null, so GetValueOrDefault can substitute the
        /// definition's default.
        /// </summary>
        private bool lastEvaluatedValueIsNull;
        #endregion

        #region Properties

        public TPropertyContainer PropertyContainer
        {
            get
            {
                return this.propertyContainer;
            }
        }

        public override IStylePropertyDefinition PropertyDefinition
        {
            get
            {
                return this.propertyDefinition;
            }
        }

        public override RadValueSource ValueSource
        {
            get
            {
                return this.valueSource;
            }
        }

        #endregion

        #region Constructors

        public StyleProperty(
            TPropertyContainer propertyContainer,
            StylePropertyDefinition<TValue, TPropertyContainer> propertyDefinition)
            : base()
        {
            this.isValueCacheVaild = false;
            this.propertyContainer = propertyContainer;
            this.propertyDefinition = propertyDefinition;

            // The new property registers itself with its container, so constructing it is enough
            // to attach it.
            this.propertyContainer.RegisterStyleProperty(this);

            this.valueSource = RadValueSource.Default;
        }

        #endregion

        #region Methods

        private void InvalidateValueCache()
        {
            this.isValueCacheVaild = false;
        }

        /// <summary>
        /// Example: a style property with no local value and no BasedOn evaluates to
        /// default(TValue), which is null for a nullable TValue, and this method returns
        /// propertyDefinition.DefaultValue instead. When GetValue takes its no-owner branch,
        /// lastEvaluatedValueIsNull is not updated and keeps its earlier state.
        /// </summary>
        public TValue GetValueOrDefault()
        {
            TValue value = this.GetValue();

            if (this.lastEvaluatedValueIsNull)
            {
                return this.propertyDefinition.DefaultValue;
            }
            
            return value;
        }

        #region Styled Element Value

        private TValue GetValueWhenInStyle()
        {
            // Throws through Guard when there is no OwnerStyle. GetValue only calls this method
            // when OwnerDocumentElement is null and OwnerStyle is not.
            Guard.ThrowExceptionIfNull(this.propertyContainer.OwnerStyle, "OwnerStyle");

            if (this.isValueCacheVaild)
            {
                return this.lastEvaluatedValue;
            }

            // In a style, the local value comes first, then the BasedOn style's value, which is
            // returned even if it is null. With neither, default(TValue) is cached and valueSource
            // keeps its previous value. The finally block marks the cache valid on every return
            // path.
            try
            {
                if (this.localValue != null)
                {
                    this.valueSource = RadValueSource.Local;
                    this.SetLastEvaluatedValue(this.localValue);
                    return this.localValue;
                }

                if (this.propertyContainer.OwnerStyle.BasedOn != null)
                {
                    TValue baseStyleValue = (TValue)this.propertyContainer.OwnerStyle.BasedOn.GetPropertyValue(this.propertyDefinition);
                    this.valueSource = RadValueSource.Parent;
                    this.SetLastEvaluatedValue(baseStyleValue);
                    return baseStyleValue;
                }

                this.SetLastEvaluatedValue(default(TValue));
                 
                return default(TValue);
            }
            finally
            {
                this.isValueCacheVaild = true;
            }
        }

        #endregion
       
        #region DocumentElement Property Value

        private TValue GetValueWhenInDocumentElement()
        {
            Guard.ThrowExceptionIfNull(this.propertyContainer.OwnerDocumentElement, "OwnerDocumentElement");

            if (this.isValueCacheVaild)
            {
                return this.lastEvaluatedValue;
            }

            // For an element, the local value comes first. Next is the owner's own style, when
            // UseStyleToEvaluateProperties and HasStyle are both true and the style yields
            // non-null. Then comes the ancestor chain through GetParentValue, and finally the
            // definition default with source Default.
            try
            {
                if (this.localValue != null)
                {
                    this.valueSource = RadValueSource.Local;
                    this.SetLastEvaluatedValue(this.localValue);
                    return this.localValue;
                }

                DocumentElement owner = this.propertyContainer.OwnerDocumentElement;
                
                if (owner.UseStyleToEvaluateProperties && owner.HasStyle)
                {
                    object styleValue = owner.Style.GetPropertyValue(this.propertyDefinition);
                    if(styleValue != null)
                    {
                        var styleSpecificValue = (TValue)styleValue;
                        this.valueSource = RadValueSource.Style;
                        SetLastEvaluatedValue(styleSpecificValue);
                        return styleSpecificValue;
                    }
                }

                DocumentElement parent = owner.Parent;

                if (parent != null)
                {
                    // A Table parent is replaced by its root document only for the null check
                    // below; GetParentValue is still given the owner's direct Parent.
                    Table tableParent = parent as Table;
                    
                    if (tableParent != null)
                    {
                        parent = tableParent.GetRootDocument();
                    }

                    if(parent != null)
                    {
                        TValue parentValue = this.GetParentValue(this.propertyContainer.OwnerDocumentElement.Parent);

                        if (parentValue != null)
                        {
                            this.valueSource = RadValueSource.Parent;
                            this.SetLastEvaluatedValue(parentValue);
                            return parentValue;
                        }
                    }
                }
                
                this.valueSource = RadValueSource.Default;
                this.SetLastEvaluatedValue(this.propertyDefinition.DefaultValue);

                return this.propertyDefinition.DefaultValue;
            }
            finally
            {
                this.isValueCacheVaild = true;
            }
        }

        /// <summary>
        /// Keeps the cached value and its null flag in step; every evaluation path writes the cache
        /// through here.
        /// </summary>
        private void SetLastEvaluatedValue(TValue value)
        {
            this.lastEvaluatedValue = value;
            this.lastEvaluatedValueIsNull = this.lastEvaluatedValue == null;
        }

        /// <summary>
        /// Element ownership wins when both owners are set. With neither owner, the definition
        /// default is returned without touching the cache or valueSource.
        /// </summary>
        public TValue GetValue()
        {
            if (this.propertyContainer.OwnerDocumentElement != null)
            {
                return this.GetValueWhenInDocumentElement();
            }
            else if (this.propertyContainer.OwnerStyle != null)
            {
                return this.GetValueWhenInStyle();
            }
                        
            return this.propertyDefinition.DefaultValue;
        }

        /// <summary>
        /// Walks up from parent, at each level trying GetLocalParentValue and then that level's
        /// style, with the owner element passed as the evaluation caller. Only styles and that hook
        /// are read, never the ancestors' own local values. Example: for a Paragraph whose Parent
        /// is a Table, the paragraph's style is tried, then the table's style. The next level is
        /// the table's root document rather than the table's Parent, and a null Parent ends the
        /// walk with default(TValue).
        /// </summary>
        private TValue GetParentValue(DocumentElement parent)
        {
            TValue parentValue = default(TValue);

            if (parent == null)
            {
                return parentValue;
            }

            // parentValue is still default(TValue) here, so for a nullable TValue this check
            // always passes. GetLocalParentValue ignores the level, so a non-null result from it
            // ends the walk at the first level.
            if (parentValue == null)
            {
                parentValue = this.GetLocalParentValue();
            }

            if (parentValue == null && parent.Style != null)
            {
                parentValue = (TValue)parent.Style.GetPropertyValue(this.propertyDefinition, this.PropertyContainer.OwnerDocumentElement);
            }

            if(parentValue == null)
            {
                DocumentElement parentToEvaluate;

                Table tableParent = parent as Table;

                if (tableParent != null)
                {
                    parentToEvaluate = tableParent.GetRootDocument();
                }
                else
                {
                    parentToEvaluate = parent.Parent;
                }

                parentValue = this.GetParentValue(parentToEvaluate);
            }
            return parentValue;
        }

        private TValue GetLocalParentValue()
        {
            if (this.propertyContainer.OwnerDocumentElement != null)
            {
                return this.GetLocalParentValueOverride();
            }
            return default(TValue);
        }

        /// <summary>
        /// Hook for subclasses; the base returns default(TValue), which lets the walk go on to the
        /// styles.
        /// </summary>
        protected virtual TValue GetLocalParentValueOverride()
        {
            return default(TValue);
        }

        #endregion
        
        internal override object GetValueAsObject(DocumentElement initialValueEvaluationCaller = null)
        {
            return this.GetValue();
        }

        internal override object GetValueOrDefaultAsObject()
        {
            return this.GetValueOrDefault();
        }
        
        internal override void SetValue(object value)
        {
            this.SetValue((TValue)value);
        }
        
        public override bool HasLocalValue()
        {
            return this.localValue != null;
        }
        
        /// <summary>
        /// Evaluating first puts the current value in lastEvaluatedValue, which CheckForValueChange
        /// uses as the old value. Example: with an evaluated value of 36.0, SetValue(36.0)
        /// re-evaluates to 36.0, Equals holds and no change is raised.
        /// </summary>
        public void SetValue(TValue value)
        {
            // Make sure value is evaluated
            this.GetValue();

            this.valueSource = RadValueSource.Local;
            this.localValue = value;

            this.CheckForValueChange(RadValueSource.Local);
        }
        
        public override void ClearValue()
        {
            // Only a property whose last evaluated source is Local is cleared; otherwise the call
            // does nothing.
            if(this.ValueSource == RadValueSource.Local)
            {
                // Make sure the value is evaluated
                this.GetValue();
                // Resetting to Default makes the check in CheckForValueChange(Default) pass,
                // whatever the fallback value turns out to be.
                this.valueSource = RadValueSource.Default;
                 
                this.localValue = default(TValue);

                this.CheckForValueChange(RadValueSource.Default);
            }
        }

        protected void CheckForValueChange(RadValueSource changedValueSource)
        {
            // Re-evaluates only when the current valueSource equals the changed source or comes
            // after it in RadValueSource's declared order; otherwise the cached value is kept.
            if (this.valueSource >= changedValueSource)
            {
                TValue oldValue = this.lastEvaluatedValue;
                this.InvalidateValueCache();
                TValue newValue = this.GetValue();

                // A change is reported when null becomes non-null, or when a non-null old value is
                // not Equals the new one. A non-null value turning null also counts, while null
                // staying null does not. Example: an old 12.0 and a new 12.0 raise nothing.
                if ((oldValue == null && newValue != null) ||
                    (oldValue != null && !oldValue.Equals(newValue)))
                {
                    this.OnPropertyValueChanged(oldValue, newValue);
                }
            }
        }

        /// <summary>
        /// Only locally set values are exported; values taken from styles, parents or defaults are
        /// not.
        /// </summary>
        internal override bool ShouldExport()
        {
            return this.HasLocalValue();
        }

        /// <summary>
        /// Changing callbacks only evaluate, filling the cache with the pre-change value so the
        /// matching Changed callback compares against the right old value.
        /// </summary>
        internal override void ParentChangingCallback()
        {
            if(this.valueSource >= RadValueSource.Parent)
            {
                this.GetValue();
            }
        }

        internal override void ParentChangedCallback()
        {
            this.CheckForValueChange(RadValueSource.Parent);
        }

        /// <summary>
        /// A parent style property change has no Changing counterpart, so the old value is passed
        /// in. When the cached value came from the parent, it is replaced by that old value so the
        /// comparison sees the real before and after.
        /// </summary>
        internal override void ParentStylePropertyChangedCallback(IStylePropertyDefinition propertyDefinition, object oldValue)
        {
            if (propertyDefinition == this.propertyDefinition)
            {
                if (this.valueSource == RadValueSource.Parent)
                {
                    this.SetLastEvaluatedValue((TValue)oldValue);
                }

                this.CheckForValueChange(RadValueSource.Parent);
            }
        }

        internal override void ParentStyleChangingCallback()
        {
            if (this.valueSource >= RadValueSource.Parent)
            {
                this.GetValue();
            }
        }

        internal override void ParentStyleChangedCallback()
        {
            this.CheckForValueChange(RadValueSource.Parent);
        }

        /// <summary>
        /// Linked style changes are checked from Local on, both here and in the two linked
        /// callbacks below.
        /// </summary>
        internal override void LinkedStyleChangingCallback()
        {
            if (this.valueSource >= RadValueSource.Local)
            {
                this.GetValue();
            }
        }

        internal override void LinkedStyleChangedCallback()
        {
            this.CheckForValueChange(RadValueSource.Local);
        }

        /// <summary>
        /// Works like ParentStylePropertyChangedCallback, but seeds the old value only when the
        /// source is Local, and re-checks from Local on.
        /// </summary>
        internal override void LinkedStylePropertyValueChangedCallback(IStylePropertyDefinition propertyDefinition, object oldValue)
        {
            if (propertyDefinition == this.propertyDefinition)
            {
                if (this.valueSource == RadValueSource.Local)
                {
                    this.SetLastEvaluatedValue((TValue)oldValue);
                }
                this.CheckForValueChange(RadValueSource.Local);
            }
        }

        internal override void StyleChangingCallback()
        {
            if (this.valueSource >= RadValueSource.Style)
            {
                this.GetValue();
            }
        }

        internal override void StyleChangedCallback()
        {
            this.CheckForValueChange(RadValueSource.Style);
        }

        /// <summary>
        /// Filters on this property's definition before pre-evaluating, just as
        /// StylePropertyValueChangedCallback does before re-checking.
        /// </summary>
        internal override void StylePropertyValueChangingCallback(IStylePropertyDefinition propertyDefinition)
        {
            if (propertyDefinition == this.propertyDefinition)
            {
                if (this.valueSource >= RadValueSource.Style)
                {
                    this.GetValue();
                }
            }
        }

        internal override void StylePropertyValueChangedCallback(IStylePropertyDefinition propertyDefinition)
        {
            if (propertyDefinition == this.propertyDefinition)
            {
                this.CheckForValueChange(RadValueSource.Style);
            }
        }

        /// <summary>
        /// A document change is re-checked the same way as a parent change.
        /// </summary>
        internal override void DocumentChangedCallback()
        {
            this.CheckForValueChange(RadValueSource.Parent);
        }

        /// <summary>
        /// Called only from CheckForValueChange. The owner element is notified when there is one,
        /// otherwise the owner style, never both.
        /// </summary>
        protected virtual void OnPropertyValueChanged(TValue oldValue, TValue newValue)
        {
            if (this.propertyContainer.OwnerDocumentElement != null)
            {
                this.propertyContainer.OwnerDocumentElement.OnPropertyValueChanged(this.propertyDefinition, oldValue, newValue);
            }
            else if (this.propertyContainer.OwnerStyle != null)
            {
                this.propertyContainer.OwnerStyle.OnPropertyValueChanged(this.propertyDefinition, oldValue, newValue);
            }
        }
        #endregion
    }
}
