/*
 * Four field types built on CodeBasedField: hyperlink, document variable, citation and
 * bibliography, plus the event data a document variable lookup raises. The types that take
 * arguments keep each one in a FieldProperty that registers itself with its owner in its
 * constructor. A property setter stores the value and calls InvalidateCode. BuildCodeOverride
 * hands the same properties to CodeBuilder as the field argument and switches, and
 * CopyPropertiesFromCodeExpression reads them back from a parsed code. GetResultFragment builds
 * what the field shows: hyperlinks wrap their content, while the other types read the main
 * document's variables, bibliographic sources and selected style.
 */
using Telerik.WinForms.Documents.Model.Fields;
using Telerik.WinForms.Documents.Model.Fields.CodeExpressions;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// HYPERLINK "uri" [\l "bookmark"] [\t "target"] [\o "tooltip"]: its result is its content (or
    /// the address) made a hyperlink.
    /// </summary>
    public class HyperlinkField : CodeBasedField
    {
        public static readonly string FieldType = "HYPERLINK";

        /// <summary>
        /// These definitions are shared by every hyperlink field; each instance's FieldProperty
        /// points at one of them to name the value it holds.
        /// </summary>
        public static readonly FieldPropertyDefinition NavigateUriProperty = new FieldPropertyDefinition("NavigateUri");
        public static readonly FieldPropertyDefinition BookmarkNameProperty = new FieldPropertyDefinition("BookmarkName");
        public static readonly FieldPropertyDefinition TargetFrameProperty = new FieldPropertyDefinition("TargetFrame");
        public static readonly FieldPropertyDefinition ToolTipProperty = new FieldPropertyDefinition("ToolTip");

        /// <summary>
        /// navigateUri is the field argument; the other three hold the \l, \t and \o switch values,
        /// as BuildCodeOverride writes them.
        /// </summary>
        private readonly FieldProperty navigateUri;
        private readonly FieldProperty bookmarkName;
        private readonly FieldProperty targetFrame;
        private readonly FieldProperty toolTip;
        /// <summary>
        /// This is the fragment given to the second constructor or copied from another hyperlink;
        /// when it is null, GetResultFragment falls back to the current result text or the address.
        /// </summary>
        private DocumentFragment content;

        public HyperlinkField()
        {
            // Creating each FieldProperty registers it with this field through RegisterProperty,
            // so these four lines are what make them the field's properties.
            this.navigateUri = new FieldProperty(this, NavigateUriProperty);
            this.bookmarkName = new FieldProperty(this, BookmarkNameProperty);
            this.targetFrame = new FieldProperty(this, TargetFrameProperty);
            this.toolTip = new FieldProperty(this, ToolTipProperty);
        }

        /// <summary>A hyperlink to the info's address (or bookmark, for an anchor) showing the given content.</summary>
        public HyperlinkField(HyperlinkInfo hyperlinkInfo, DocumentFragment content)
            : this()
        {
            // An anchor's NavigateUri holds a bookmark name, so it goes into the \l value and the
            // address stays empty; GetHyperlinkInfo later rebuilds IsAnchor from exactly that
            // pair.
            if (hyperlinkInfo.IsAnchor)
            {
                this.bookmarkName.SetValue(hyperlinkInfo.NavigateUri);
            }
            else
            {
                this.navigateUri.SetValue(hyperlinkInfo.NavigateUri);
            }

            // Only Self is stored, as "_self". Blank leaves the \t value null, and
            // GetHyperlinkInfo reads any value other than "_self" back as Blank.
            this.targetFrame.SetValue(hyperlinkInfo.Target == HyperlinkTargets.Self ? "_self" : null);
            this.content = content;
            // The values above were set on the FieldProperty objects directly rather than through
            // the setters, so the code is invalidated once here.
            this.InvalidateCode();
        }

        public override string FieldTypeName
        {
            get { return HyperlinkField.FieldType; }
        }

        [XamlSerializable("")]
        public string NavigateUri
        {
            get { return this.navigateUri.GetValue(); }
            set
            {
                // Setting a string drops any nested field that supplied the value before; reading
                // it back then returns this text rather than a nested result.
                this.navigateUri.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable("")]
        public string BookmarkName
        {
            get { return this.bookmarkName.GetValue(); }
            set
            {
                this.bookmarkName.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable("")]
        public string TargetFrame
        {
            get { return this.targetFrame.GetValue(); }
            set
            {
                this.targetFrame.SetValue(value);
                this.InvalidateCode();
            }
        }

        [XamlSerializable("")]
        public string ToolTip
        {
            get { return this.toolTip.GetValue(); }
            set
            {
                this.toolTip.SetValue(value);
                this.InvalidateCode();
            }
        }

        /// <summary>The link the result carries: a bookmark anchor when \l is given, else the address.</summary>
        public HyperlinkInfo GetHyperlinkInfo()
        {
            // A link is an anchor only when there is no address but there is a bookmark; with both
            // set, the address wins. For example, NavigateUri "" and BookmarkName "_Ref1" give an
            // anchor to "_Ref1".
            bool isAnchor = string.IsNullOrEmpty(this.NavigateUri) && !string.IsNullOrEmpty(this.BookmarkName);
            return new HyperlinkInfo
            {
                IsAnchor = isAnchor,
                NavigateUri = isAnchor ? this.BookmarkName : this.NavigateUri,
                Target = this.TargetFrame == "_self" ? HyperlinkTargets.Self : HyperlinkTargets.Blank
            };
        }

        /// <summary>
        /// This is the inverse of BuildCodeOverride, with the same switch letters. A nested-field
        /// argument is kept as a field, and a null node clears the property.
        /// </summary>
        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            this.navigateUri.SetValue(fieldCodeExpression.FieldArgumentNode);
            this.bookmarkName.SetValue(fieldCodeExpression.GetSwitchArgument("\\l"));
            this.targetFrame.SetValue(fieldCodeExpression.GetSwitchArgument("\\t"));
            this.toolTip.SetValue(fieldCodeExpression.GetSwitchArgument("\\o"));
        }

        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.navigateUri);
            this.CodeBuilder.AddSwitch("\\l", this.bookmarkName);
            this.CodeBuilder.AddSwitch("\\t", this.targetFrame);
            this.CodeBuilder.AddSwitch("\\o", this.toolTip);
        }

        /// <summary>
        /// The base copies the shared field data first. The cast throws if fromField is not a
        /// HyperlinkField. Nested values are deep-copied by FieldProperty, but content is assigned
        /// by reference, so both fields hold the same fragment instance.
        /// </summary>
        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);
            HyperlinkField typedField = (HyperlinkField)fromField;
            this.navigateUri.CopyPropertiesFrom(typedField.navigateUri);
            this.bookmarkName.CopyPropertiesFrom(typedField.bookmarkName);
            this.targetFrame.CopyPropertiesFrom(typedField.targetFrame);
            this.toolTip.CopyPropertiesFrom(typedField.toolTip);
            this.content = typedField.content;
        }

        protected override DocumentFragment GetResultFragment()
        {
            HyperlinkInfo info = this.GetHyperlinkInfo();
            DocumentFragment fragment = this.content;
            if (fragment == null)
            {
                // An imported or already shown link keeps the text it displays; only a link without any
                // text shows its address.
                DocumentFragment current = this.CurrentResultFragment;
                // Trailing line and paragraph breaks are trimmed, so a current result of just
                // "\r\n" counts as empty and the address is shown instead.
                string text = current != null ? current.GetText().TrimEnd('\r', '\n') : null;
                // With neither text nor an address, the fragment is built from an empty string.
                fragment = this.CreateFragmentFromText(string.IsNullOrEmpty(text) ? info.NavigateUri ?? string.Empty : text);
            }

            // The same info built above is used both for the fallback text and for the link
            // itself.
            return this.MakeHyperlinkFragment(fragment, info);
        }

        /// <summary>
        /// Returns a blank instance; CopyPropertiesFrom fills it to make a copy of the same type.
        /// </summary>
        public override Field CreateInstance()
        {
            return new HyperlinkField();
        }
    }

    /// <summary>Raised when a DOCVARIABLE field reads a document variable: a handler may give the value.</summary>
    public class DocumentVariableEvaluatingEventArgs : System.EventArgs
    {
        public DocumentVariableEvaluatingEventArgs(string name, object value)
        {
            this.Name = name;
            this.Value = value;
        }

        public string Name { get; private set; }
        /// <summary>
        /// The value starts as the stored variable value and is settable, so a handler can replace
        /// what the field shows; Name cannot change.
        /// </summary>
        public object Value { get; set; }
    }

    /// <summary>DOCVARIABLE name: shows the value of the document variable of that name.</summary>
    public class DocumentVariableField : CodeBasedField
    {
        public static readonly string FieldType = "DOCVARIABLE";
        public static readonly FieldPropertyDefinition VariableNameProperty = new FieldPropertyDefinition("VariableName");

        private readonly FieldProperty variableName;

        public DocumentVariableField()
        {
            this.variableName = new FieldProperty(this, VariableNameProperty);
        }

        public override string FieldTypeName
        {
            get { return DocumentVariableField.FieldType; }
        }

        [XamlSerializable("")]
        public string VariableName
        {
            get { return this.variableName.GetValue(); }
            set
            {
                this.variableName.SetValue(value);
                this.InvalidateCode();
            }
        }

        /// <summary>A variable's value as the text a field shows and a file stores.</summary>
        public static string ConvertValueToString(object value)
        {
            // A null value gives empty text. Other values use the invariant culture, so 1.5
            // becomes "1.5" whatever the current culture's decimal separator.
            return value == null ? string.Empty : System.Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture);
        }

        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            this.variableName.SetValue(fieldCodeExpression.FieldArgumentNode);
        }

        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.variableName);
        }

        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);
            this.variableName.CopyPropertiesFrom(((DocumentVariableField)fromField).variableName);
        }

        protected override DocumentFragment GetResultFragment()
        {
            // Variables are read from the MainDocument when the field's document has one, and from
            // the field's own document otherwise.
            RadDocument document = this.Document != null ? (this.Document.MainDocument ?? this.Document) : null;
            // With no document or no variable name, the result is empty and no event is raised.
            if (document == null || string.IsNullOrEmpty(this.VariableName))
            {
                return this.CreateFragmentFromText(string.Empty);
            }

            // The stored value seeds the args, OnDocumentVariableEvaluating gives handlers the
            // chance to change it, and the final args.Value is what gets shown.
            DocumentVariableEvaluatingEventArgs args = new DocumentVariableEvaluatingEventArgs(this.VariableName, document.DocumentVariables[this.VariableName]);
            document.OnDocumentVariableEvaluating(args);
            return this.CreateFragmentFromText(ConvertValueToString(args.Value));
        }

        public override Field CreateInstance()
        {
            return new DocumentVariableField();
        }
    }

    /// <summary>CITATION tag: the citation of the document's bibliographic source with that tag, in the selected style.</summary>
    public class CitationField : CodeBasedField
    {
        public static readonly string FieldType = "CITATION";
        public static readonly FieldPropertyDefinition SourceNameProperty = new FieldPropertyDefinition("SourceName");
        /// <summary>
        /// This text is shown as the result when the source or the selected style is missing.
        /// </summary>
        private const string SourceNotFound = "Invalid source specified.";

        private readonly FieldProperty sourceName;

        public CitationField()
        {
            this.sourceName = new FieldProperty(this, SourceNameProperty);
        }

        public override string FieldTypeName
        {
            get { return CitationField.FieldType; }
        }

        [XamlSerializable("")]
        public string SourceName
        {
            get { return this.sourceName.GetValue(); }
            set
            {
                this.sourceName.SetValue(value);
                this.InvalidateCode();
            }
        }

        /// <summary>
        /// A nested-field argument keeps its field, so SourceName then returns that field's current
        /// result text.
        /// </summary>
        protected override void CopyPropertiesFromCodeExpression(FieldCodeExpression fieldCodeExpression)
        {
            this.sourceName.SetValue(fieldCodeExpression.FieldArgumentNode);
        }

        protected override void BuildCodeOverride()
        {
            this.CodeBuilder.SetFieldArgument(this.sourceName);
        }

        public override void CopyPropertiesFrom(Field fromField)
        {
            base.CopyPropertiesFrom(fromField);
            this.sourceName.CopyPropertiesFrom(((CitationField)fromField).sourceName);
        }

        protected override DocumentFragment GetResultFragment()
        {
            RadDocument document = this.Document != null ? (this.Document.MainDocument ?? this.Document) : null;
            // A missing document also yields a null source, so the single null check on the next
            // line covers both cases and document is not null after it.
            BibliographicReferences.BibliographicSource source = document != null ? document.GetBibliographicSource(this.SourceName) : null;
            if (source == null || document.SelectedBibliographicStyle == null)
            {
                return this.CreateFragmentFromText(SourceNotFound);
            }

            return this.CreateFragmentFromText(document.SelectedBibliographicStyle.GetCitation(source));
        }

        public override Field CreateInstance()
        {
            return new CitationField();
        }
    }

    /// <summary>BIBLIOGRAPHY: one record paragraph per bibliographic source of the document, in the selected style.</summary>
    public class BibliographyField : CodeBasedField
    {
        public static readonly string FieldType = "BIBLIOGRAPHY";
        private const string NoSources = "There are no sources in the current document.";

        public override string FieldTypeName
        {
            get { return BibliographyField.FieldType; }
        }

        protected override DocumentFragment GetResultFragment()
        {
            RadDocument document = this.Document != null ? (this.Document.MainDocument ?? this.Document) : null;
            // A missing document, a missing style or an empty source list all give the same
            // NoSources text.
            if (document == null || document.SelectedBibliographicStyle == null || document.BibliographicSources.Count == 0)
            {
                return this.CreateFragmentFromText(NoSources);
            }

            // The records go into a new single-section document that becomes the result, with one
            // block per source in BibliographicSources order; three sources give three blocks.
            RadDocument result = new RadDocument();
            Section section = new Section();
            result.Sections.Add(section);
            foreach (BibliographicReferences.BibliographicSource source in document.BibliographicSources)
            {
                section.Blocks.Add(document.SelectedBibliographicStyle.GetBibliographyRecord(source));
            }

            return new DocumentFragment(result);
        }

        /// <summary>
        /// Has no properties of its own, so copying relies on the inherited CopyPropertiesFrom.
        /// </summary>
        public override Field CreateInstance()
        {
            return new BibliographyField();
        }
    }
}
