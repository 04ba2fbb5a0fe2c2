/*
 * Holds the style properties of either a style definition or a document element, keyed by property
 * definition, and ties them to a named style and to revision tracking. An instance gets at most
 * one owner, through a constructor or one of the owner setters, and subclasses then register their
 * properties in InitProperties. Changes to the style name or the style object are reported to the
 * root RadDocument and are passed as callbacks to every registered property. Instances marked as
 * original properties do not notify their owner. For revisions, a snapshot of the current values
 * is kept in OriginalProperties next to a RevisionInfo, and comparing the current values with that
 * snapshot decides which properties count as changed.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.ComponentModel;
using Telerik.WinForms.Documents.Model.Revisions;
using Telerik.WinForms.Documents.Utils;

namespace Telerik.WinForms.Documents.Model.Styles
{
    public abstract class DocumentElementPropertiesBase : IElementWithStyle
    {
        #region Fields

        /// <summary>
        /// The owner fields are mutually exclusive: once either is set, both owner setters throw.
        /// </summary>
        private StyleDefinition ownerStyle;
        private DocumentElement ownerDocumentElement;
        /// <summary>
        /// Maps each registered definition to its property instance; it is filled only through
        /// RegisterStyleProperty.
        /// </summary>
        private readonly RadStylePropertyCollection definitionToStyleProperties;
        private StyleDefinition style;
        /// <summary>
        /// When true, the StyleName setter still raises the document's changing notification but
        /// skips the changed one.
        /// </summary>
        private bool suppressDocumentElementStyleNameChanged;

        /// <summary>
        /// Snapshot of the values before a tracked change; its IsOriginalProperties flag is set
        /// when it is assigned.
        /// </summary>
        private DocumentElementPropertiesBase originalProperties;
        /// <summary>
        /// Raw stored name; the StyleName setter turns null into empty, so this is never null.
        /// </summary>
        private string styleName = string.Empty;

        #endregion

        #region Construction and initialization

        /// <summary>
        /// The collection is created before InitProperties because subclasses register into it
        /// there; this constructor leaves the owner unset for a later SetStyleOwner or
        /// SetDocumentElementOwner call.
        /// </summary>
        internal DocumentElementPropertiesBase()
        {
            this.definitionToStyleProperties = new RadStylePropertyCollection();
            this.InitProperties();
        }

        /// <summary>
        /// The owner is assigned before InitProperties runs.
        /// </summary>
        public DocumentElementPropertiesBase(StyleDefinition owner)
        {
            this.definitionToStyleProperties = new RadStylePropertyCollection();
            this.SetStyleOwner(owner);
            this.InitProperties();
        }

        public DocumentElementPropertiesBase(DocumentElement owner)
        {
            this.definitionToStyleProperties = new RadStylePropertyCollection();
            this.SetDocumentElementOwner(owner);
            this.InitProperties();
        }

        /// <summary>
        /// The once-only check comes before the null guard, so a second call throws
        /// InvalidOperationException even when the new owner is null.
        /// </summary>
        internal virtual void SetStyleOwner(StyleDefinition owner)
        {
            if (this.ownerStyle != null || this.ownerDocumentElement != null)
            {
                throw new InvalidOperationException("Owner cannot be set more than once.");
            }

            Guard.ThrowExceptionIfNull(owner, "owner");
            this.ownerStyle = owner;
        }

        internal virtual void SetDocumentElementOwner(DocumentElement owner)
        {
            if (this.ownerStyle != null || this.ownerDocumentElement != null)
            {
                throw new InvalidOperationException("Owner cannot be set more than once.");
            }

            Guard.ThrowExceptionIfNull(owner, "owner");
            this.ownerDocumentElement = owner;
        }

        /// <summary>
        /// Called by every constructor after the property collection exists; subclasses create
        /// their properties here and pass them to RegisterStyleProperty.
        /// </summary>
        protected abstract void InitProperties();

        #endregion

        #region Public members

        public IEnumerable<StylePropertyBase> StyleProperties
        {
            get
            {
                return this.definitionToStyleProperties.Properties;
            }
        }

        internal StyleDefinition OwnerStyle
        {
            get
            {
                return this.ownerStyle;
            }
        }

        internal DocumentElement OwnerDocumentElement
        {
            get
            {
                return this.ownerDocumentElement;
            }
        }

        /// <summary>
        /// True when no registered property reports ShouldExport, including the case where nothing
        /// is registered.
        /// </summary>
        internal virtual bool IsEmpty
        {
            get
            {
                return !this.definitionToStyleProperties.Properties.Any(prop => prop.ShouldExport());
            }
        }

        /// <summary>
        /// Marks a revision snapshot. The flag is set by OriginalStyleName, by the
        /// OriginalProperties setter and by SaveOriginalProperties, and it stops notifications to
        /// the owner element and the document.
        /// </summary>
        internal bool IsOriginalProperties
        {
            get;
            private set;
        }

        public string StyleName
        {
            get
            {
                // A default style reads as an empty name here; RealStyleName and the explicit
                // interface getter return the stored name instead.
                if (this.style != null && this.style.IsDefault)
                {
                    return string.Empty;
                }

                return this.styleName;
            }

            set
            {
                // Null is normalized first so that, for example, assigning null when the name is
                // already empty returns early with no notifications.
                if (value == null)
                {
                    value = string.Empty;
                }

                if (this.styleName == value)
                {
                    return;
                }

                // An element with a parent reports to its root document; a parentless element
                // reports only if it is itself a RadDocument, otherwise no notification is sent.
                RadDocument document = null;

                if (!this.IsOriginalProperties)
                {
                    if (this.OwnerDocumentElement != null)
                    {
                        if (this.OwnerDocumentElement.Parent != null)
                        {
                            document = this.OwnerDocumentElement.GetRootDocument();
                        }
                        else
                        {
                            document = this.OwnerDocumentElement as RadDocument;
                        }
                    }

                    if (document != null)
                    {
                        // The changing notification is sent before the stored name changes and is
                        // not affected by the suppress flag.
                        document.OnDocumentElementStyleNameChanging(this);
                    }
                }

                this.styleName = value;

                if (this.styleName == null)
                {
                    this.styleName = string.Empty;
                }

                if (!this.IsOriginalProperties && !this.suppressDocumentElementStyleNameChanged && document != null)
                {
                    document.OnDocumentElementStyleNameChanged(this);
                }
            }
        }

        /// <summary>
        /// Serialized form of the name of a snapshot; on a live instance it reads as empty.
        /// </summary>
        [XamlSerializable("")]
        public string OriginalStyleName
        {
            get
            {
                if (this.IsOriginalProperties)
                {
                    return this.StyleName;
                }

                return string.Empty;
            }

            set
            {
                // The flag is set before the assignment so that the StyleName setter treats a
                // non-empty value as a snapshot name and sends no document notifications; an empty
                // value clears the flag.
                this.IsOriginalProperties = !string.IsNullOrEmpty(value);
                this.StyleName = value;
            }
        }

        /// <summary>
        /// Returns the stored name even when the style is default, which the public StyleName
        /// getter hides.
        /// </summary>
        internal string RealStyleName
        {
            get
            {
                return this.styleName;
            }
        }

        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public virtual StyleDefinition Style
        {
            get
            {
                return this.style;
            }

            // Order matters: the type check (the base implementation rejects every style), the
            // owner check, then the document-specific filters, and only then any state change.
            set
            {
                if (this.style == value)
                {
                    return;
                }

                if (value != null)
                {
                    this.ValidateStyleType(value);
                }

                this.VerifySupportStyle();

                // A RadDocument cannot have its style cleared, and it silently ignores a style
                // that belongs to another document.
                if (this.OwnerDocumentElement is RadDocument)
                {
                    if (value == null)
                    {
                        return;
                    }

                    if (value.Document != null && value.Document != this.OwnerDocumentElement)
                    {
                        return;
                    }
                }

                // The previous style is kept for the per-property difference and for the document
                // notification.
                StyleDefinition oldStyle = this.style;

                this.OnStyleChanging();
                this.style = value;
                // The cached name follows the new style: empty for null or a null name.
                this.styleName = (this.style == null) ? string.Empty : this.style.Name ?? string.Empty;
                this.OnStyleChanged();

                // Sends the subclass hook one change argument for each property that differs
                // between the old and new style.
                this.OnStyleChanged(oldStyle, this.style);

                RadDocument document;
                // VerifySupportStyle has already ensured there is an owner element here; the
                // document is null for a parentless element that is not a RadDocument.
                if (this.OwnerDocumentElement.Parent != null)
                {
                    document = this.OwnerDocumentElement.GetRootDocument();
                }
                else
                {
                    document = this.OwnerDocumentElement as RadDocument;
                }

                RadDocument.OnElementStyleChanged(document, this, oldStyle);
            }
        }

        #endregion

        #region Revisions

        /// <summary>
        /// Depends only on RevisionInfo being set, not on whether a snapshot exists.
        /// </summary>
        public bool HasRevisions
        {
            get
            {
                return this.RevisionInfo != null;
            }
        }

        public RevisionInfo RevisionInfo
        {
            get;
            set;
        }

        public DocumentElementPropertiesBase OriginalProperties
        {
            get
            {
                return this.originalProperties;
            }

            // Assigning a snapshot marks it as original properties; assigning null drops the
            // reference but leaves the old instance's flag unchanged.
            internal set
            {
                if (this.originalProperties == value)
                {
                    return;
                }

                this.originalProperties = value;
                if (this.originalProperties != null)
                {
                    this.originalProperties.IsOriginalProperties = true;
                }
            }
        }

        #endregion

        #region Properties

        internal void RegisterStyleProperty(StylePropertyBase property)
        {
            this.definitionToStyleProperties.Add(property.PropertyDefinition, property);
        }

        /// <summary>
        /// Returns null when the definition was never registered.
        /// </summary>
        public StylePropertyBase GetStyleProperty(IStylePropertyDefinition propertyDefinition)
        {
            StylePropertyBase result = null;
            this.definitionToStyleProperties.TryGetValue(propertyDefinition, out result);
            return result;
        }

        /// <summary>
        /// Linear search by property name that stops at the first matching definition; returns null
        /// when no name matches.
        /// </summary>
        public StylePropertyBase GetStyleProperty(string propertyName)
        {
            StylePropertyBase result = null;
            foreach (IStylePropertyDefinition properyDefinition in this.definitionToStyleProperties.PropertyDefinitions)
            {
                if (properyDefinition.PropertyName == propertyName)
                {
                    this.definitionToStyleProperties.TryGetValue(properyDefinition, out result);
                    break;
                }
            }

            return result;
        }

        /// <summary>
        /// Works only with the same runtime type and copies only Local values, so values the source
        /// inherits are left alone here. The main style name is not copied, but the source's
        /// revision snapshot, its style name and a deep copy of its RevisionInfo are.
        /// </summary>
        public virtual void CopyPropertiesFrom(DocumentElementPropertiesBase fromProperties)
        {
            if (fromProperties == null || fromProperties.GetType() != this.GetType())
            {
                return;
            }

            foreach (StylePropertyBase prop in fromProperties.StyleProperties)
            {
                if (prop.ValueSource == RadValueSource.Local)
                {
                    object valueFromObject = prop.GetValueAsObject(null);
                    StylePropertyBase propertyToSet = this.GetStyleProperty(prop.PropertyDefinition);
                    propertyToSet.SetValue(valueFromObject);
                }
            }

            if (fromProperties.HasRevisions)
            {
                this.OriginalProperties = this.CreateInstance();
                this.OriginalProperties.CopyPropertiesFrom(fromProperties.OriginalProperties);
                this.OriginalProperties.StyleName = fromProperties.OriginalProperties.StyleName;

                this.RevisionInfo = fromProperties.RevisionInfo.CreateDeepCopy();
            }
        }

        /// <summary>
        /// With no predicate, this copies the current value of every property whatever its source;
        /// the predicate limits the copy to properties whose ValueSource it accepts.
        /// </summary>
        internal void CopyAllPropertiesFrom(DocumentElementPropertiesBase fromProperties, Func<RadValueSource, bool> valueSourceCompare = null)
        {
            if (fromProperties == null || fromProperties.GetType() != this.GetType())
            {
                return;
            }

            foreach (StylePropertyBase prop in fromProperties.StyleProperties)
            {
                if (valueSourceCompare == null || valueSourceCompare(prop.ValueSource))
                {
                    object valueFromObject = prop.GetValueAsObject(null);
                    StylePropertyBase propertyToSet = this.GetStyleProperty(prop.PropertyDefinition);
                    propertyToSet.SetValue(valueFromObject);
                }
            }
        }

        /// <summary>
        /// Local values here win: only properties not set locally here take the other set's local
        /// values. For example, if this has a local size and the other has a local size and color,
        /// only the color is taken.
        /// </summary>
        public void MergePropertiesWith(DocumentElementPropertiesBase propertiesToMergeWith)
        {
            if (propertiesToMergeWith == null || propertiesToMergeWith.GetType() != this.GetType())
            {
                return;
            }

            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                if (prop.ValueSource != RadValueSource.Local)
                {
                    StylePropertyBase sourceProp = propertiesToMergeWith.GetStyleProperty(prop.PropertyDefinition);
                    if (sourceProp.ValueSource == RadValueSource.Local)
                    { 
                        object valueFromObject = sourceProp.GetValueAsObject(null);
                        prop.SetValue(valueFromObject);
                    }

                }
            }
        }

        internal void SetPropertyValue(IStylePropertyDefinition propertyDefinition, object newValue)
        {
            StylePropertyBase prop = this.GetStyleProperty(propertyDefinition);
            prop.SetValue(newValue);
        }

        internal object GetPropertyValue(IStylePropertyDefinition propertyDefinition, DocumentElement initialValueEvaluationCaller = null)
        {
            StylePropertyBase prop = this.GetStyleProperty(propertyDefinition);
            return prop.GetValueAsObject(initialValueEvaluationCaller);
        }

        /// <summary>
        /// Null means either that the property is not set locally or that its local value is null.
        /// </summary>
        internal object GetLocalPropertyValue(IStylePropertyDefinition propertyDefinition)
        {
            StylePropertyBase prop = this.GetStyleProperty(propertyDefinition);
            if (prop.ValueSource == RadValueSource.Local)
            {
                return prop.GetValueAsObject(null);
            }

            return null;
        }

        #endregion

        #region IElementWithStyle implementation

        /// <summary>
        /// Reads the raw name, unlike the public StyleName, which hides the name of a default
        /// style.
        /// </summary>
        string IElementWithStyle.StyleName
        {
            get
            {
                return this.styleName;
            }

            set
            {
                this.StyleName = value;
            }
        }

        /// <summary>
        /// Resyncs the cached name from the current style, so Style must be set when this is
        /// called.
        /// </summary>
        void IElementWithStyle.StyleNameChanged()
        {
            this.styleName = this.Style.Name ?? string.Empty;
        }

        /// <summary>
        /// Drops the style and raises the style-changed callbacks, but unlike the Style setter it
        /// leaves the cached name as it was and does not notify the document.
        /// </summary>
        void IElementWithStyle.OnStyleRemovedFromDocument()
        {
            if (this.style != null)
            {
                this.OnStyleChanging();
                this.style = null;
                this.OnStyleChanged();
            }
        }

        void IElementWithStyle.StylePropertyChanging(object sender, StylePropertyChangeEventArgs args)
        {
            this.StylePropertyValueChangingCallback(args.PropertyDefinition);
        }

        /// <summary>
        /// Order: the properties react first, then the owner element (skipped for snapshots), then
        /// the subclass hook.
        /// </summary>
        void IElementWithStyle.StylePropertyChanged(object sender, StylePropertyChangeEventArgs args)
        {
            this.StylePropertyValueChangedCallback(args.PropertyDefinition);

            if (!this.IsOriginalProperties)
            {
                this.OwnerDocumentElement.OnStylePropertyChanged(args);
            }

            this.OnStylePropertyChangedOverride(args);
        }

        protected virtual void OnStylePropertyChangedOverride(StylePropertyChangeEventArgs args)
        {
        }

        #endregion

        private void OnStyleChanged(StyleDefinition oldStyle, StyleDefinition newStyle)
        {
            foreach (StylePropertyChangeEventArgs args in StyleDefinition.GetDifference(oldStyle, newStyle))
            {
                this.OnStylePropertyChangedOverride(args);
            }
        }

        /// <summary>
        /// Properties are updated before the owner element is told, and a snapshot never notifies
        /// its owner.
        /// </summary>
        protected virtual void OnStyleChanged()
        {
            this.StyleChangedCallback();

            if (!this.IsOriginalProperties)
            {
                this.OwnerDocumentElement.OnStyleChanged();
            }
        }

        protected virtual void OnStyleChanging()
        {
            this.StyleChangingCallback();

            if (!this.IsOriginalProperties)
            {
                this.OwnerDocumentElement.OnStyleChanging();
            }
        }

        /// <summary>
        /// The base implementation rejects every style; subclasses whose elements support styles
        /// override it.
        /// </summary>
        protected virtual void ValidateStyleType(StyleDefinition value)
        {
            throw new InvalidOperationException(string.Format("DocumentElements of type {0} don't support styles", this.GetType().Name));
        }

        #region Private implementation

        /// <summary>
        /// Only instances owned by a document element can take a style; instances owned by a style
        /// definition and instances with no owner throw.
        /// </summary>
        private void VerifySupportStyle()
        {
            if (this.OwnerStyle != null || this.OwnerDocumentElement == null)
            {
                throw new InvalidOperationException("Element does not support style");
            }
        }

        /// <summary>
        /// Must return an empty instance of the same concrete type; it is used for revision
        /// snapshots.
        /// </summary>
        protected abstract DocumentElementPropertiesBase CreateInstance();

        /// <summary>
        /// True only when both sets have revisions, share a type, have RevisionInfo that
        /// ShouldMerge accepts, and have the same changed definitions (matched by reference) with
        /// equal current values.
        /// </summary>
        internal static bool HasSameChange(DocumentElementPropertiesBase first, DocumentElementPropertiesBase second)
        {
            if (!first.HasRevisions || !second.HasRevisions)
            {
                return false;
            }

            if (first.GetType() != second.GetType())
            {
                return false;
            }

            if (!RevisionInfo.ShouldMerge(first.RevisionInfo, second.RevisionInfo))
            {
                return false;
            }

            List<StylePropertyBase> firstProperties = first.GetChangedProeprties();
            List<StylePropertyBase> secondProperties = second.GetChangedProeprties();

            if (firstProperties.Count != secondProperties.Count)
            {
                return false;
            }

            foreach (StylePropertyBase firstProp in firstProperties)
            {
                StylePropertyBase secondProp = secondProperties.FirstOrDefault(p => p.PropertyDefinition == firstProp.PropertyDefinition);

                if (secondProp == null || !object.Equals(firstProp.GetValueAsObject(null), secondProp.GetValueAsObject(null)))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Call this together with EnableDocumentElementStyleNameChanged around bulk name updates;
        /// until then, name changes send only the changing notification.
        /// </summary>
        internal void DisableDocumentElementStyleNameChanged()
        {
            this.suppressDocumentElementStyleNameChanged = true;
        }

        internal void EnableDocumentElementStyleNameChanged()
        {
            this.suppressDocumentElementStyleNameChanged = false;
        }

        /// <summary>
        /// The snapshot is taken only once, so repeated calls replace RevisionInfo but keep the
        /// state from before the first tracked change. It records RealStyleName so that a default
        /// style's name is also preserved.
        /// </summary>
        internal void SaveOriginalProperties(RevisionInfo info)
        {
            Guard.ThrowExceptionIfNull(this.OwnerDocumentElement, "OwnerDocumentElement");

            if (this.IsOriginalProperties)
            {
                throw new InvalidOperationException("Cannot save original properties");
            }

            if (this.OriginalProperties == null)
            {
                this.OriginalProperties = this.CreateInstance();
                this.OriginalProperties.CopyPropertiesFrom(this);
                this.OriginalProperties.StyleName = this.RealStyleName;

                this.OriginalProperties.IsOriginalProperties = true;
            }

            this.RevisionInfo = info;
            this.InvalidateDocumentRevisions();
        }

        /// <summary>
        /// Removes both the revision and its snapshot, then invalidates the document's revision
        /// cache.
        /// </summary>
        internal void ClearRevisionInfo()
        {
            this.RevisionInfo = null;
            this.OriginalProperties = null;
            this.InvalidateDocumentRevisions();
        }

        /// <summary>
        /// Does nothing when there is no owner element or no root document.
        /// </summary>
        private void InvalidateDocumentRevisions()
        {
            if (this.OwnerDocumentElement != null)
            {
                RadDocument document = this.OwnerDocumentElement.GetRootDocument();

                if (document != null)
                {
                    document.InvalidateRevisionsCache();
                }
            }
        }

        /// <summary>
        /// True when the current state matches the snapshot: the same raw style name and the same
        /// local values. Because the check short-circuits, OriginalProperties is read only when
        /// revisions exist.
        /// </summary>
        internal bool ShouldClearRevisionInfo()
        {
            return this.HasRevisions && this.RealStyleName == this.OriginalProperties.RealStyleName && this.HasSameLocalValues(this.OriginalProperties);
        }

        /// <summary>
        /// Compares first which definitions are set locally and then their values. For example,
        /// local {Bold, Size=12} against local {Bold, Size=14} gives equal sets, but the Size
        /// values differ, so the result is false.
        /// </summary>
        internal bool HasSameLocalValues(DocumentElementPropertiesBase other)
        {
            HashSet<IStylePropertyDefinition> firstDefinitions = new HashSet<IStylePropertyDefinition>();
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                if (prop.ValueSource == RadValueSource.Local)
                {
                    firstDefinitions.Add(prop.PropertyDefinition);
                }
            }

            HashSet<IStylePropertyDefinition> secondDefinitions = new HashSet<IStylePropertyDefinition>();
            foreach (StylePropertyBase prop in other.StyleProperties)
            {
                if (prop.ValueSource == RadValueSource.Local)
                {
                    secondDefinitions.Add(prop.PropertyDefinition);
                }
            }

            // Equal counts plus an empty difference after ExceptWith mean the two sets are
            // identical.
            if (firstDefinitions.Count != secondDefinitions.Count)
            {
                return false;
            }

            firstDefinitions.ExceptWith(secondDefinitions);

            if (firstDefinitions.Count != 0)
            {
                return false;
            }

            foreach (IStylePropertyDefinition definition in secondDefinitions)
            {
                if (!object.Equals(this.GetLocalPropertyValue(definition), other.GetLocalPropertyValue(definition)))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Walks the BasedOn chain upward from the given style and then reverses it, so the
        /// base-most style prints first; for a style based on another, the base style's text comes
        /// before its own.
        /// </summary>
        private string RevealStyleFormatting(StyleDefinition styleDefinition)
        {
            StringBuilder builder = new StringBuilder();

            List<string> styles = new List<string>();

            while (styleDefinition != null)
            {
                builder = new StringBuilder();
                builder.AppendLine("Style.ParagraphProperties:");
                builder.AppendLine(styleDefinition.ParagraphProperties.ToString());

                builder.AppendLine("Style.SpanProperties:");
                builder.Append(styleDefinition.SpanProperties.ToString());
                styles.Add(builder.ToString());

                styleDefinition = styleDefinition.BasedOn;
            }

            styles.Reverse();
            builder = new StringBuilder();
            foreach (string styleString in styles)
            {
                builder.AppendLine(styleString);
            }

            return builder.ToString();
        }

        /// <summary>
        /// Requires a snapshot. The output starts with the current style name when it differs from
        /// the snapshot's, then lists each changed property's current value, separated by commas.
        /// </summary>
        internal string RevealRevisionFormatting()
        {
            StringBuilder builder = new StringBuilder();
            List<StylePropertyBase> changedProperties = this.GetChangedProeprties();

            if (this.styleName != this.OriginalProperties.styleName)
            {
                builder.Append(string.Format("{0}", this.styleName));
                if (changedProperties.Count > 0)
                {
                    builder.Append(", ");
                }
            }

            int len = changedProperties.Count - 1;
            for (int i = 0; i <= len; i++)
            {
                builder.Append(string.Format("{1}", changedProperties[i].PropertyDefinition.PropertyName, changedProperties[i].GetValueAsObject(null)));

                if (i < len)
                {
                    builder.Append(", ");
                }
            }

            return builder.ToString();
        }

        /// <summary>
        /// A property counts as changed when its value source differs from the snapshot's, even if
        /// the values are equal, or when its value differs. A snapshot must exist and must have
        /// every definition registered.
        /// </summary>
        private List<StylePropertyBase> GetChangedProeprties()
        {
            List<StylePropertyBase> result = new List<StylePropertyBase>();
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                StylePropertyBase originalProperty = this.OriginalProperties.GetStyleProperty(prop.PropertyDefinition);

                object originalValue = originalProperty.GetValueAsObject(null);
                object newValue = prop.GetValueAsObject(null);

                if (prop.ValueSource != originalProperty.ValueSource)
                {
                    result.Add(prop);
                }
                else if (!object.Equals(originalValue, newValue))
                {
                    result.Add(prop);
                }
            }

            return result;
        }

        /// <summary>
        /// A style owner prints its name and base name; an element owner prints its type and its
        /// style chain. Both then list only the local values.
        /// </summary>
        public override string ToString()
        {
            StringBuilder stringBuilder = new StringBuilder();

            if (this.OwnerStyle != null)
            {
                stringBuilder.AppendLine(string.Format("StyleName: '{0}'; Based On: '{1}';", this.OwnerStyle.Name, this.ownerStyle.BasedOn == null ? "null" : this.ownerStyle.BasedOn.Name));
            }
            else
            {
                stringBuilder.AppendLine(string.Format("{0}", this.OwnerDocumentElement.GetType().Name));
                if (this.OwnerDocumentElement.Style != null)
                {
                    stringBuilder.Append(this.RevealStyleFormatting(this.OwnerDocumentElement.Style));
                }
            }

            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                if (prop.ValueSource == RadValueSource.Local)
                {
                    stringBuilder.AppendLine(string.Format("   {0}: {1}", prop.PropertyDefinition.PropertyName, prop.GetValueAsObject(null)));
                }
            }

            return stringBuilder.ToString();
        }

        #endregion

        #region REVISE
        /// <summary>
        /// Clears the value of every registered property.
        /// </summary>
        public void ClearProperties()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.ClearValue();
            }
        }

        #region Property change event handling


        /// <summary>
        /// This callback and the ones below each forward the same notification to every registered
        /// property.
        /// </summary>
        internal void ParentChangingCallback()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.ParentChangingCallback();
            }
        }

        internal void ParentChangedCallback()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.ParentChangedCallback();
            }
        }

        internal void ParentStylePropertyChangedCallback(IStylePropertyDefinition propertyDefinition, object oldValue)
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.ParentStylePropertyChangedCallback(propertyDefinition, oldValue);
            }
        }

        internal void ParentStyleChangingCallback()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.ParentStyleChangingCallback();
            }
        }

        internal void ParentStyleChangedCallback()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.ParentStyleChangedCallback();
            }
        }

        internal void StyleChangingCallback()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.StyleChangingCallback();
            }
        }

        internal void StyleChangedCallback()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.StyleChangedCallback();
            }
        }

        internal void StylePropertyValueChangingCallback(IStylePropertyDefinition propertyDefinition)
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.StylePropertyValueChangingCallback(propertyDefinition);
            }
        }

        internal void StylePropertyValueChangedCallback(IStylePropertyDefinition propertyDefinition)
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.StylePropertyValueChangedCallback(propertyDefinition);
            }
        }

        internal void DocumentChangedCallback()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.DocumentChangedCallback();
            }
        }

        internal void DocumentChangingCallback()
        {
            foreach (StylePropertyBase prop in this.StyleProperties)
            {
                prop.DocumentChangingCallback();
            }
        }

        #endregion

        #endregion
    }
}
