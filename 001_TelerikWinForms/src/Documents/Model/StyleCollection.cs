/*
 * Keeps a document's styles keyed by name and keeps the styles, the document and styled elements
 * consistent. Adding a style also registers its BasedOn and linked styles, assigns the document,
 * raises CollectionChanged, and listens for renames so the key follows the name. It then gives
 * itself to any elements queued under that name in the waiting list. Removing a style reverses
 * these steps and cascades to its linked style. Lookups create built-in styles on demand, and
 * GetSortedTopologicallyStyles orders styles so that dependencies come first.
 */
namespace Telerik.WinForms.Documents.Model
{
    #region Usings

    using System.Collections;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.Linq;
    using Telerik.WinForms.Documents.Model.Styles;
    using Telerik.WinForms.Documents.Utils;
    using Telerik.WinForms.Documents.Layout;
    using Telerik.WinForms.Documents;
    #endregion

    public class StyleCollection : INotifyCollectionChanged, IEnumerable<StyleDefinition>
    {
        #region Fields

        private readonly RadDocument document;
        /// <summary>
        /// Elements whose StyleName refers to a style not yet in this collection, grouped by that
        /// name. AddInternal assigns the style to them and drops the group once the style arrives.
        /// </summary>
        private readonly Dictionary<string, List<IElementWithStyle>> elementsWaitingForStyle = new Dictionary<string, List<IElementWithStyle>>();
        private readonly Dictionary<string, StyleDefinition> dictionary = new Dictionary<string, StyleDefinition>();
        /// <summary>
        /// At most one default style per StyleType; a later default of the same type replaces the
        /// earlier one.
        /// </summary>
        private readonly Dictionary<StyleType, StyleDefinition> defaultStyles = new Dictionary<StyleType, StyleDefinition>(); 
        /// <summary>
        /// Set only while Clear runs, so that StyleDefinitions being torn down are not queued as
        /// waiting elements.
        /// </summary>
        private bool isClearInProgress;

        #endregion

        #region Constructors

        public StyleCollection(RadDocument document)
        {
            this.document = document;
        }

        #endregion

        #region Properties
        internal IDictionary<StyleType, StyleDefinition> DefaultStyles
        {
            get
            {
                return this.defaultStyles;
            }
        }

        private IDictionary<string, StyleDefinition> Dictionary
        {
            get
            {
                return this.dictionary;
            }
        }
        public int Count
        {
            get
            {
                return this.dictionary.Count;
            }
        }

        public RadDocument Document
        {
            get
            {
                return this.document;
            }
        }

        /// <summary>
        /// Reading through the indexer can add a built-in style to the collection, and so raise
        /// CollectionChanged, because lookups auto-add built-ins.
        /// </summary>
        public StyleDefinition this[string styleName]
        {
            get
            {
                return this.GetValueOrNull(styleName);
            }
        }

        #endregion

        #region Methods

        public void Remove(StyleDefinition style)
        {
            this.Remove(style.Name);
        }

        /// <summary>
        /// The linked style's name is captured first and removed last. If that linked style links
        /// back to this one, the recursive Remove finds this name already gone and stops.
        /// </summary>
        public void Remove(string name)
        {
            StyleDefinition style = this.Dictionary.GetValueOrNull(name);
            if (style != null)
            {
                string linkedStyleName = string.Empty;
                if (style.LinkedStyle != null)
                {
                    linkedStyleName = style.LinkedStyle.Name;
                }

                this.Dictionary.Remove(name);

                if (style.IsDefault)
                {
                    StyleDefinition defaultStyle = this.defaultStyles.GetValueOrNull(style.Type);
                    // The default entry is dropped only when it is this same instance, so a
                    // different default registered later for the type survives.
                    if (object.ReferenceEquals(style, defaultStyle))
                    {
                        this.defaultStyles.Remove(style.Type);
                    }
                }

                style.NameChanged -= this.Style_NameChanged;

                var arguments = new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Remove, style);
                this.OnCollectionChanged(arguments);

                this.UnregisterElementWaitingForStyle(style);
                // The style can be queued both under its own StyleName and through its
                // linked-style wrapper, so both entries are withdrawn.
                this.UnregisterElementWaitingForStyle(style.LinkedStyleWrapper);

                style.Document = null;

                if (!string.IsNullOrEmpty(linkedStyleName))
                {
                    this.Remove(linkedStyleName);
                }
            }
        }

        public void Add(StyleDefinition style)
        {
            this.EnsureStyleRegistered(style);
        }

        private void AddInternal(StyleDefinition style)
        {
            if (style == null)
            {
                throw new System.ArgumentNullException("style");
            }

            bool isDefaultDocumentStyle = style.Name == RadDocumentDefaultStyles.DefaultDocumentStyleName;

            // A duplicate name throws, except for the default document style. That style replaces
            // the existing entry and is pushed to the document through SetStyle.
            if (this.Dictionary.GetValueOrNull(style.Name) != null)
            {
                if (isDefaultDocumentStyle)
                {
                    this.Remove(style.Name);
                    //we need to force update that Document style
                    this.document.SetStyle(style);
                }
                else
                {
                    throw new System.InvalidOperationException(string.Format("Style with name {0} is already registered", style.Name));
                }
            }

            // A priority still at the default value is filled in: built-in styles take it from
            // their metadata, and custom styles get 0. Any explicitly set priority is kept.
            if (style.UIPriority == UIPriorityHelper.DefaultUIPriority)
            {
                if (BuiltInStyles.IsBuiltInStyle(style.Name))
                {
                    style.UIPriority = BuiltInStyles.GetStyleMetaData(style.Name).UIPriority;
                }
                else if (style.IsCustom)
                {
                    style.UIPriority = 0;
                }
            }

            // The style is stored before its BasedOn and linked styles are registered. A linked
            // style that points back therefore finds this instance already present, and
            // EnsureStyleRegistered leaves it alone instead of looping.
            this.Dictionary[style.Name] = style;

            if (style.IsDefault)
            {
                this.defaultStyles[style.Type] = style;
            }

            if (style.BasedOn != null)
            {
                this.EnsureStyleRegistered(style.BasedOn);
            }

            if (style.LinkedStyle != null)
            {
                this.EnsureStyleRegistered(style.LinkedStyle);
            }

            style.Document = this.document;
            var arguments = new NotifyCollectionChangedEventArgs(NotifyCollectionChangedAction.Add, style);
            this.OnCollectionChanged(arguments);

            style.NameChanged += this.Style_NameChanged;

            // A base or linked name that is set but not yet resolved to an object is reported to
            // the document.
            if (!string.IsNullOrEmpty(style.BasedOnName) && style.BasedOn == null)
            {
                this.Document.OnDocumentElementStyleNameChanged(style);
            }

            if (!string.IsNullOrEmpty(style.LinkedStyleName) && style.LinkedStyle == null)
            {
                this.Document.OnDocumentElementStyleNameChanged(style.LinkedStyleWrapper);
            }

            List<IElementWithStyle> elements = this.elementsWaitingForStyle.GetValueOrNull(style.Name);
            if (elements != null)
            {
                // The list is copied because assigning Style can change the waiting lists while
                // the loop runs.
                foreach (IElementWithStyle element in elements.ToList())
                {
                    element.Style = style;
                }
                this.elementsWaitingForStyle.Remove(style.Name);
                // Table styles that have conditional parts get those parts' local properties
                // invalidated once elements are bound to the style.
                if (style.Type == StyleType.Table && style.ConditionalTableStylesCollection.Count > 0)
                {
                    style.InvalidateLocalPropertiesInConditionalTableStyles();
                }
            }
        }

        public void Clear()
        {
            this.isClearInProgress = true;

            try
            {
                // Keys are copied because Remove changes the dictionary. A key whose style was
                // already removed by a linked-style cascade is simply not found. The finally block
                // resets the flag even if a removal throws.
                foreach (string key in this.Dictionary.Keys.ToList())
                {
                    this.Remove(key);
                }
            }
            finally
            {
                this.isClearInProgress = false;
            }
        }

        internal void Style_NameChanged(object sender, NameChangingEventArgs e)
        {
            // Renaming to a name held by another style throws before anything changes. Otherwise
            // the entry is re-keyed under the new name.
            if (this.Dictionary.GetValueOrNull(e.NewName) != null)
            {
                throw new System.InvalidOperationException();
            }

            this.Dictionary.Remove(e.OldName);
            this.Dictionary[e.NewName] = (StyleDefinition)sender;
        }

        internal void EnsureStyleRegistered(StyleDefinition styleDefinition)
        {
            // There are three cases. An absent name is added. The same instance already present is
            // left as is. A different instance with the same name first has the old one removed,
            // along with its linked style, and then the new one added.
            StyleDefinition existingStyleDefinition = this.Dictionary.GetValueOrNull(styleDefinition.Name);

            if (existingStyleDefinition == null)
            {
                this.AddInternal(styleDefinition);
            }
            else if (existingStyleDefinition != styleDefinition)
            {
                this.Remove(existingStyleDefinition);
                this.AddInternal(styleDefinition);
            }
        }
        internal void EnsureBuiltInStyleRegistered(string styleName)
        {
            // Throws for names that are not built in. When BuiltInStyles.GetStyle returns null,
            // nothing is added.
            Guard.ThrowExceptionIfFalse(BuiltInStyles.IsBuiltInStyle(styleName), styleName + " is not a built in style.");

            StyleDefinition value = this.Dictionary.GetValueOrNull(styleName);
            if (value != null)
            {
                return;
            }

            value = BuiltInStyles.GetStyle(styleName);
            if (value != null)
                this.Add(value);
        }

        IEnumerator<StyleDefinition> IEnumerable<StyleDefinition>.GetEnumerator()
        {
            // Enumerates a snapshot, so callers may add or remove styles while iterating, as
            // CloneStylesFrom and lookups that add built-ins do.
            StyleDefinition[] styles = Dictionary.Values.ToArray();
            foreach (StyleDefinition style in styles)
            {
                yield return style;
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return ((IEnumerable<StyleDefinition>)this).GetEnumerator();
        }

        public StyleDefinition GetValueOrNull(string styleName, bool autoAddBuiltInStyles = true)
        {
            StyleDefinition outputStyle = this.Dictionary.GetValueOrNull(styleName);

            // Passing false makes this a pure lookup that never grows the collection.
            if (autoAddBuiltInStyles && outputStyle == null && BuiltInStyles.IsBuiltInStyle(styleName))
            {
                this.EnsureBuiltInStyleRegistered(styleName);
                outputStyle = this.Dictionary.GetValueOrNull(styleName);
            }

            return outputStyle;
        }

        /// <summary>
        /// Replaces every style with copies made by the StyleDefinition copy constructor, bracketed
        /// by the document's style-update calls. Passing this collection itself is a no-op, since
        /// clearing it would otherwise empty the source.
        /// </summary>
        internal void CloneStylesFrom(StyleCollection styleCollection)
        {
            if (object.ReferenceEquals(this, styleCollection))
            {
                return;
            }

            if (this.document != null)
            {
                this.document.BeginStylesUpdate();
            }

            this.Clear();

            foreach (StyleDefinition styleDefinition in styleCollection)
            {
                this.Add(new StyleDefinition(styleDefinition));
            }

            if (this.document != null)
            {
                this.document.EndStylesUpdate();
            }
        }

        internal void CopyMissingStylesFrom(StyleCollection styleCollection)
        {
            if (object.ReferenceEquals(this, styleCollection))
            {
                return;
            }

            if (this.document != null)
            {
                this.document.BeginStylesUpdate();
            }

            foreach (StyleDefinition styleDefinition in styleCollection)
            {
                // ContainsKey is used instead of GetValueOrNull so that the check does not itself
                // create built-in styles. Existing styles are never overwritten.
                if (!this.Dictionary.ContainsKey(styleDefinition.Name))
                {
                    this.Add(new StyleDefinition(styleDefinition));
                }
            }

            if (this.document != null)
            {
                this.document.EndStylesUpdate();
            }
        }

        #endregion

        #region INotifyCollectionChanged Members

        public event NotifyCollectionChangedEventHandler CollectionChanged;

        protected virtual void OnCollectionChanged(NotifyCollectionChangedEventArgs args)
        {
            NotifyCollectionChangedEventHandler collectionChanged = this.CollectionChanged;
            if (collectionChanged != null)
            {
                collectionChanged(this, args);
            }
        }

        #endregion

        #region Element And Style migration

        /// <summary>
        /// Elements with no style name are ignored, and an element is queued under its current
        /// StyleName at most once.
        /// </summary>
        internal void RegisterElementWaitingForStyle(IElementWithStyle element)
        {
            if (string.IsNullOrEmpty(element.StyleName))
            {
                return;
            }

            if (this.isClearInProgress && element is StyleDefinition)
            {
                return;
            }

            List<IElementWithStyle> elements = this.elementsWaitingForStyle.GetValueOrNull(element.StyleName);
            if (elements == null)
            {
                elements = new List<IElementWithStyle>();
                this.elementsWaitingForStyle[element.StyleName] = elements;
            }

            if (!elements.Contains(element))
            {
                elements.Add(element);
            }
        }

        internal void UnregisterElementWaitingForStyle(IElementWithStyle element)
        {
            if (string.IsNullOrEmpty(element.StyleName))
            {
                return;
            }

            List<IElementWithStyle> elements = this.elementsWaitingForStyle.GetValueOrNull(element.StyleName);

            if (elements != null)
            {
                elements.Remove(element);
            }
        }

        /// <summary>
        /// Elements whose style the target collection already holds, or can create as a built-in,
        /// are bound immediately. All others are moved to the target's waiting list.
        /// </summary>
        internal void MoveElementsWaitingForStyleToCollection(StyleCollection styleCollection)
        {
            this.ResolveElementsWaitingForStyle(styleCollection);
            this.MoveElementsWaitingForStyleToCollectionInternal(styleCollection);
        }

        private void ResolveElementsWaitingForStyle(StyleCollection styleCollection)
        {
            var elements = this.elementsWaitingForStyle.ToArray();
            foreach (KeyValuePair<string, List<IElementWithStyle>> element in elements)
            {
                IElementWithStyle[] arr = element.Value.ToArray();
                foreach (IElementWithStyle withStyle in arr)
                {
                    var style = styleCollection.GetValueOrNull(withStyle.StyleName);
                    if (style != null)
                    {
                        withStyle.Style = style;
                        this.UnregisterElementWaitingForStyle(withStyle);
                    }
                }
            }
        }

        private void MoveElementsWaitingForStyleToCollectionInternal(StyleCollection styleCollection)
        {
            var elements = this.elementsWaitingForStyle.ToArray();
            foreach (KeyValuePair<string, List<IElementWithStyle>> element in elements)
            {
                IElementWithStyle[] arr = element.Value.ToArray();
                foreach (IElementWithStyle withStyle in arr)
                {
                    this.UnregisterElementWaitingForStyle(withStyle);
                    styleCollection.RegisterElementWaitingForStyle(withStyle);
                }
            }
        }

        #endregion

        #region Sort styles topologically

        /// <summary>
        /// Depth-first post-order traversal: a style's BasedOn style always comes before it. For
        /// character styles the linked style comes before it as well. For example, if Heading1 is
        /// based on Normal, Normal is listed first.
        /// </summary>
        internal IEnumerable<StyleDefinition> GetSortedTopologicallyStyles()
        {
            HashSet<StyleDefinition> visited = new HashSet<StyleDefinition>();
            List<StyleDefinition> result = new List<StyleDefinition>();

            foreach (StyleDefinition style in this)
            {
                Visit(style, visited, result);
            }

            return result;
        }

        private static void Visit(StyleDefinition style, HashSet<StyleDefinition> visited, List<StyleDefinition> result)
        {
            if (visited.Contains(style))
            {
                return;
            }
            // The style is marked visited before recursing, so a cycle through base or linked
            // styles ends instead of recursing forever.
            visited.Add(style);

            if (style.BasedOn != null)
            {
                Visit(style.BasedOn, visited, result);
            }
            if (style.LinkedStyle != null && style.Type == StyleType.Character)
            {
                Visit(style.LinkedStyle, visited, result);
            }
            result.Add(style);
        }

        #endregion
    }
}
