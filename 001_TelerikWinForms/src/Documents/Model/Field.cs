/*
 * Models a field as three cached fragments (code, display name and result) and shows one of them
 * according to DisplayMode. Reading a fragment goes through EnsureInitialized, which calls Update
 * when a fragment is missing or the subclass reports stale code. Update handles nested fields
 * first, then refreshes the start marker's default span style and rebuilds the code if needed, and
 * finally gets the display name and result from the subclass. A field without its own display name
 * keeps one fragment object for both. Registered FieldProperty objects back values that may be
 * nested fields, and FieldPropertySetters carries those through serialization until EndInit.
 */
using System.Linq;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;
using Telerik.WinForms.Documents.Model.Styles;
using System.Windows;
using System.ComponentModel.Design;
 
namespace Telerik.WinForms.Documents.Model
{
    public abstract class Field :
        ISupportInitialize
    {
        /// <summary>
        /// Doubled braces are escapes for string.Format, so wrapping "MERGEFIELD Name" gives "{
        /// MERGEFIELD Name }".
        /// </summary>
        protected static readonly string CodeFragmentFormat = "{{ {0} }}";
        /// <summary>
        /// With the type name MERGEFIELD this gives «MERGEFIELD»; MergeField formats its property
        /// path instead.
        /// </summary>
        protected static readonly string DisplayNameFragmentFormat = "«{0}»";

        /// <summary>
        /// All three are null until the first Update; the getters below fill them on demand, while
        /// CurrentResultFragment reads without building.
        /// </summary>
        private DocumentFragment codeFragment;
        private DocumentFragment displayNameFragment;
        private DocumentFragment resultFragment;
        private FieldDisplayMode displayMode;
        private RadDocument document;

        /// <summary>
        /// Keyed by definition; RegisterProperty uses Add, so registering a second property with
        /// the same definition throws ArgumentException.
        /// </summary>
        private readonly Dictionary<FieldPropertyDefinition, FieldProperty> properties;

        private Telerik.WinForms.Documents.Model.Fields.EvaluationContext evaluationContext;
        /// <summary>
        /// Holds values only around serialization: it is built on read from nested properties, set
        /// on load, and cleared by EndInit.
        /// </summary>
        private List<FieldPropertySetter> fieldPropertySetters;

        public abstract string FieldTypeName { get; }

        /// <summary>The kind of field, for the document's merge-field and valid-field checks.</summary>
        public FieldTypes Type
        {
            // A NotSupportedField reports InvalidField, a MergeField reports MergeField, and every
            // other field reports Other.
            get { return this is NotSupportedField ? FieldTypes.InvalidField : this is MergeField ? FieldTypes.MergeField : FieldTypes.Other; }
        }

        /// <summary>The kind of field, for the editor's citation, caption and hyperlink code.</summary>
        public FieldType FieldType
        {
            get
            {
                if (this is CitationField || this is BibliographyField)
                {
                    return FieldType.BibliographyCitation;
                }

                if (this is SequentialField)
                {
                    return FieldType.Sequential;
                }

                return this is HyperlinkField ? FieldType.Hyperlink : FieldType.Other;
            }
        }
        public abstract Field CreateInstance();

        protected abstract DocumentFragment GetCodeFragment();


        protected abstract DocumentFragment GetResultFragment();

        protected abstract bool IsCodeValid();

        /// <summary>
        /// True when any registered property currently holds a nested field instead of text; with
        /// no registered properties it returns false.
        /// </summary>
        internal bool HasNestedFields
        {
            get 
            {
                foreach (KeyValuePair<FieldPropertyDefinition, FieldProperty> setter in this.properties)
                {
                    if (setter.Value.IsNestedField)
                    {
                        return true;
                    }
                }

                return false;
            }
        }

        internal virtual HeaderFooterFieldUpdateBehavior HeaderFooterUpdateBehavior
        {
            get
            {
                return HeaderFooterFieldUpdateBehavior.OnShowing;
            }
        }

        /// <summary>
        /// Decides whether display name and result are separate fragments; when false, both setters
        /// and Update store one shared fragment.
        /// </summary>
        public virtual bool HasDisplayNameFragment
        {
            get
            {
                return false;
            }
        }

        /// <summary>What stands between the field's markers, as the layout collection removes it.</summary>
        internal FieldRange Range
        {
            get { return new FieldRange(this.FieldStart); }
        }

        /// <summary>The containers of the content the field shows now.</summary>
        internal IEnumerable<FieldRangeStart> RangeContainers
        {
            get { return this.Range.DocumentElementContainers; }
        }

        /// <summary>The containers of the field's result, once updated, as the layout collection inserts them.</summary>
        internal IEnumerable<FieldRangeStart> ResultContainers
        {
            get { return this.Range.DocumentElementContainers; }
        }

        internal void ChangeDisplayMode(FieldDisplayMode displayMode)
        {
            this.DisplayMode = displayMode;
        }

        public FieldRangeStart FieldStart
        {
            get;
            internal set;
        }

        [XamlSerializable]
        public FieldDisplayMode DisplayMode
        {
            get
            {
                return this.displayMode;
            }
            set
            {
                // Only the stored mode changes; no fragment is rebuilt here, because
                // GetFragmentToDisplay fetches the fragment for the new mode on demand.
                if (this.displayMode != value)
                {
                    this.displayMode = value;
                }
            }
        }

        internal DocumentFragment CodeFragment
        {
            // Reading may run a full Update; the setter checks annotation ranges before storing.
            get
            {
                this.EnsureInitialized();
                return this.codeFragment;
            }
            set
            {
                DocumentFragment.VerifyAnnotationRanges(value);
                this.codeFragment = value;
            }
        }

        internal DocumentFragment DisplayNameFragment
        {
            get
            {
                this.EnsureInitialized();
                return this.displayNameFragment;
            }
            set
            {
                // Without a separate display name, assigning here also replaces the result, and
                // assigning ResultFragment likewise replaces the display name.
                if (this.HasDisplayNameFragment)
                {
                    this.displayNameFragment = value;
                }
                else
                {
                    this.SetResultAndDispalyNameFragments(value);
                }
            }
        }

        /// <summary>
        /// The result as it stands, without rebuilding it (null before the first update).
        /// </summary>
        internal DocumentFragment CurrentResultFragment
        {
            get { return this.resultFragment; }
        }

        internal DocumentFragment ResultFragment
        {
            get
            {
                this.EnsureInitialized();
                return this.resultFragment;
            }
            set
            {
                if (this.HasDisplayNameFragment)
                {
                    this.resultFragment = value;
                }
                else
                {
                    this.SetResultAndDispalyNameFragments(value);
                }
            }
        }

        public EvaluationContext EvaluationContext
        {
            get
            {
                // A new context is made when none exists or when its document is null, so the
                // context follows this field's current Document.
                if (this.evaluationContext == null ||
                    this.evaluationContext.Document == null)
                {
                    this.evaluationContext = new EvaluationContext(this.Document);
                }

                return this.evaluationContext;
            }
            internal set
            {
                this.evaluationContext = value;
            }
        }

        private void SetResultAndDispalyNameFragments(DocumentFragment fragment)
        {
            this.resultFragment = fragment;
            this.displayNameFragment = fragment;
        }

        public RadDocument Document
        {
            get
            {
                // Caches the root document once the start marker can reach one; while FieldStart
                // is null the result stays null and the lookup is retried on the next read.
                if (this.document != null)
                {
                    return this.document;
                }

                if (this.FieldStart != null)
                {
                    this.document = this.FieldStart.GetRootDocument();
                }

                return this.document;
            }
            internal set
            {
                this.document = value;
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [XamlCompositePropertySerializable]
        public List<FieldPropertySetter> FieldPropertySetters
        {
            get
            {
                // Built once from the nested properties only, pairing each property name with its
                // nested field; plain text values are left out, and the list is not rebuilt until
                // EndInit clears it.
                if (this.fieldPropertySetters == null)
                {
                    this.fieldPropertySetters = this.properties
                                                    .Where(p => p.Value.IsNestedField)
                                                    .Select(p => new FieldPropertySetter(p.Key.PropertyName, p.Value.Field))
                                                    .ToList();
                }
                return this.fieldPropertySetters;
            }
            set
            {
                this.fieldPropertySetters = value;
            }
        }

        public Field()
        {
            this.properties = new Dictionary<FieldPropertyDefinition, FieldProperty>();
        }

        private void EnsureInitialized()
        {
            // Right after construction all three fragments are null, so the first read of any of
            // them runs Update and fills all three.
            if (this.codeFragment == null ||
                this.displayNameFragment == null ||
                this.resultFragment == null ||
                !this.IsCodeValid())
            {
                this.Update();
            }
        }

        internal virtual void SaveState(Dictionary<string, object> state, bool savePaginationInformation)
        {
        }

        internal virtual void RestoreState(Dictionary<string, object> state)
        {
        }

        public DocumentFragment GetFragmentToDisplay()
        {
            return this.GetFragmentByDisplayMode(this.DisplayMode);
        }

        public DocumentFragment GetFragmentByDisplayMode(FieldDisplayMode mode)
        {
            // Each case goes through a getter that may run Update first; an undefined enum value
            // throws NotSupportedException.
            switch (mode)
            {
                case FieldDisplayMode.Code:
                    return this.CodeFragment;
                case FieldDisplayMode.DisplayName:
                    return this.DisplayNameFragment;
                case FieldDisplayMode.Result:
                    return this.ResultFragment;
                default:
                    throw new NotSupportedException(mode.ToString());
            }
        }

        public void SetFragmentByDisplayMode(FieldDisplayMode mode, DocumentFragment fragment)
        {
            switch (mode)
            {
                case FieldDisplayMode.Code:
                    this.CodeFragment = fragment;
                    break;
                case FieldDisplayMode.DisplayName:
                    this.DisplayNameFragment = fragment;
                    break;
                case FieldDisplayMode.Result:
                    this.ResultFragment = fragment;
                    break;
                default:
                    throw new NotSupportedException(mode.ToString());
            }

            DocumentFragment.VerifyAnnotationRanges(fragment);
        }

        /// <summary>
        /// Skips spans made only of whitespace and braces. For code split into the spans "{ ",
        /// "MERGEFIELD Name" and " }", the second span is chosen. A new Span is built from the
        /// match, and its style is replaced by the document's character style of the same name when
        /// one exists. The method never returns null: with no match it returns an empty Span.
        /// </summary>
        private Span GetFirstNonEmptySpanOrDefault(DocumentFragment fragment)
        {
            Span span = null;

            foreach (Span currentSpan in fragment.EnumerateChildrenOfType<Span>())
            {
                if (!string.IsNullOrEmpty(currentSpan.Text))
                {
                    for (int i = 0; i < currentSpan.Text.Length; i++)
                    {
                        if (!char.IsWhiteSpace(currentSpan.Text[i]) && currentSpan.Text[i] != '{' && currentSpan.Text[i] != '}')
                        {
                            span = new Span(currentSpan);
                            break;
                        }
                    }
                }
                if (span != null)
                {
                    break;
                }
            }

            if (span != null)
            {
                if (this.Document != null && !string.IsNullOrEmpty(span.StyleName))
                {
                    StyleDefinition definition = this.Document.StyleRepository.GetValueOrNull(span.StyleName, true);
                    if (definition != null && definition.Type == StyleType.Character)
                    {
                        span.Style = definition;
                    }
                }
            }

            return span ?? new Span();
        }

        public void Update()
        {
            foreach (FieldProperty fieldProperty in this.properties.Values)
            {
                if (fieldProperty.IsNestedField)
                {
                    // Each nested field is parsed again from its own code fragment. A non-null
                    // result replaces it and takes this field's document and evaluation context
                    // before being updated recursively.
                    CodeBasedField result = CodeBasedFieldFactory.CreateFromFieldFragment(fieldProperty.Field.CodeFragment, fieldProperty.Field as CodeBasedField);
                    if (result != null)
                    {
                        fieldProperty.SetValue(result);
                        fieldProperty.Field.Document = this.Document;
                        fieldProperty.Field.EvaluationContext = this.EvaluationContext;
                    }
                    fieldProperty.Field.Update();
                }
            }

            // Runs before the code is rebuilt, so the style read from the old code is the one
            // GetCodeFragment applies to the new spans.
            this.UpdateDefaultSpanStyle();

            // The code is rebuilt only when it is missing or stale, but the display name and
            // result are rebuilt on every Update.
            if (this.codeFragment == null || !this.IsCodeValid())
            {
                this.codeFragment = this.GetCodeFragment();
                DocumentFragment.VerifyAnnotationRanges(this.codeFragment);
            }
            if (this.HasDisplayNameFragment)
            {
                this.displayNameFragment = this.GetDisplayNameFragment();
                this.resultFragment = this.GetResultFragment();
            }
            else
            {
                this.SetResultAndDispalyNameFragments(this.GetResultFragment());
            }
        }

        /// <summary>
        /// Picks the style source: the code fragment when present, else the display name, else the
        /// result. With no fragment at all nothing changes. Otherwise the first meaningful span
        /// becomes the start marker's default style, which CreateSpan and GetCodeFragment copy onto
        /// new spans.
        /// </summary>
        internal void UpdateDefaultSpanStyle()
        {
            Span newDefaultSpan = null;
            if (this.codeFragment == null)
            {
                if (this.displayNameFragment != null)
                {
                    newDefaultSpan = this.GetFirstNonEmptySpanOrDefault(this.displayNameFragment);
                }
                else if (this.resultFragment != null)
                {
                    newDefaultSpan = this.GetFirstNonEmptySpanOrDefault(this.resultFragment);
                }
                if (newDefaultSpan != null && this.FieldStart != null)
                {
                    this.FieldStart.UpdateDefaultSpanStyle(newDefaultSpan);
                }
            }
            else
            {
                newDefaultSpan = this.GetFirstNonEmptySpanOrDefault(this.codeFragment);
                if (newDefaultSpan != null && this.FieldStart != null)
                {
                    this.FieldStart.UpdateDefaultSpanStyle(newDefaultSpan);
                }
            }
        }

        /// <summary>
        /// Null or empty text gives an empty fragment. Text that has no line break after
        /// TelerikHelper.CleanUpNewLines becomes one span built from the text as passed in.
        /// Otherwise each line becomes a paragraph: A, two line breaks, B gives three paragraphs,
        /// the middle one empty.
        /// </summary>
        protected DocumentFragment CreateFragmentFromText(string text)
        {
            DocumentFragment resultFragment = new DocumentFragment();

            if (!string.IsNullOrEmpty(text))
            {
                string modifiedText = TelerikHelper.CleanUpNewLines(text);

                if (!modifiedText.Contains("\r\n"))
                {
                    Span span = this.CreateSpan(text);
                    resultFragment.Add(span);
                }
                else
                {
                    // StringSplitOptions.None keeps empty entries, so blank lines and a trailing
                    // break survive as empty paragraphs.
                    string[] lines = modifiedText.Split(new string[] { "\r\n" }, StringSplitOptions.None);

                    foreach (string textLine in lines)
                    {
                        Paragraph paragraph = new Paragraph();

                        if (!string.IsNullOrEmpty(textLine))
                        {
                            paragraph.Inlines.Add(this.CreateSpan(textLine));
                        }

                        resultFragment.Add(paragraph);
                    }

                }
            }

            return resultFragment;
        }

        private Span CreateSpan(string text)
        {
            Span span = new Span(text);

            // Without a start marker the span keeps default formatting.
            if (this.FieldStart != null)
            {
                span.CopyPropertiesFromStyle(this.FieldStart.DefaultSpanStyle);
            }

            return span;
        }

        /// <summary>
        /// The default display name is the type name in guillemets; fields without one get a newly
        /// built result fragment.
        /// </summary>
        protected virtual DocumentFragment GetDisplayNameFragment()
        {
            if (this.HasDisplayNameFragment)
            {
                return this.CreateFragmentFromText(string.Format(DisplayNameFragmentFormat, this.FieldTypeName));
            }

            return this.GetResultFragment();
        }

        /// <summary>
        /// CreateInstance supplies an empty field from the subclass, and the virtual
        /// CopyPropertiesFrom chain then fills it.
        /// </summary>
        public Field CreateDeepCopy()
        {
            Field result = this.CreateInstance();
            result.CopyPropertiesFrom(this);
            return result;
        }

        /// <summary>
        /// Fragments that exist on the source are deep-copied, not shared. The split into display
        /// name and result follows this field's HasDisplayNameFragment. A new EvaluationContext is
        /// made for this field's document instead of reusing the source's.
        /// </summary>
        public virtual void CopyPropertiesFrom(Field fromField)
        {
            if (fromField == null)
            {
                throw new ArgumentNullException("fromField");
            }

            if (fromField.codeFragment != null)
            {
                DocumentFragment.VerifyAnnotationRanges(fromField.codeFragment);
                this.codeFragment = fromField.codeFragment.CreateDeepCopy();
                DocumentFragment.VerifyAnnotationRanges(this.codeFragment);
            }
            if (this.HasDisplayNameFragment)
            {
                if (fromField.displayNameFragment != null)
                {
                    this.displayNameFragment = fromField.displayNameFragment.CreateDeepCopy();
                }
                if (fromField.resultFragment != null)
                {
                    this.resultFragment = fromField.resultFragment.CreateDeepCopy();
                }
            }
            else if (fromField.resultFragment != null)
            {
                this.SetResultAndDispalyNameFragments(fromField.resultFragment.CreateDeepCopy());
            }
            this.DisplayMode = fromField.DisplayMode;
            this.EvaluationContext = new EvaluationContext(this.Document);
        }

        internal void RegisterProperty(FieldProperty property)
        {
            this.properties.Add(property.PropertyDefinition, property);
        }

        public void BeginInit()
        {
        }

        /// <summary>
        /// Applies each setter to the registered property with the same name; a name with no match
        /// is skipped. Clearing the list afterwards makes the next read of FieldPropertySetters
        /// rebuild it from the properties.
        /// </summary>
        public void EndInit()
        {
            if (this.fieldPropertySetters != null)
            {
                foreach (FieldPropertySetter setter in this.fieldPropertySetters)
                {
                    FieldProperty p = this.properties.Values.FirstOrDefault(p1 => p1.PropertyDefinition.PropertyName == setter.PropertyName);
                    if (p != null)
                    {
                        p.SetValue(setter.NestedFieldValue);
                    }
                }
            }

            this.fieldPropertySetters = null;
        }

        /// <summary>
        /// An unregistered definition throws KeyNotFoundException instead of adding a property; the
        /// nested-field overload below behaves the same way.
        /// </summary>
        public void SetPropertyValue(FieldPropertyDefinition propertyDefinition, string value)
        {
            FieldProperty fieldProperty;
            if (this.properties.TryGetValue(propertyDefinition, out fieldProperty))
            {
                fieldProperty.SetValue(value);
            }
            else
            {
                throw new KeyNotFoundException("Cannot find filed property with name: " + propertyDefinition.PropertyName);
            }
        }

        public void SetPropertyValue(FieldPropertyDefinition propertyDefinition, Field nestedField)
        {
            FieldProperty fieldProperty;
            if (this.properties.TryGetValue(propertyDefinition, out fieldProperty))
            {
                fieldProperty.SetValue(nestedField);
            }
            else
            {
                throw new KeyNotFoundException("Cannot find filed property with name: " + propertyDefinition.PropertyName);
            }
        }

        /// <summary>
        /// A result that was never built counts as empty.
        /// </summary>
        protected bool IsResultFragmentEmpty()
        {
            if (this.resultFragment != null)
            {
                return this.resultFragment.IsEmpty;
            }
            return true;
        }
    }

    /// <summary>A field's range: its start marker stands for what lies between the markers.</summary>
    internal class FieldRange
    {
        private readonly FieldRangeStart start;

        public FieldRange(FieldRangeStart start)
        {
            this.start = start;
        }

        public IEnumerable<FieldRangeStart> DocumentElementContainers
        {
            // A null start marker gives an empty sequence; otherwise the sequence holds the start
            // marker alone.
            get { return this.start == null ? new FieldRangeStart[0] : new[] { this.start }; }
        }
    }
}
