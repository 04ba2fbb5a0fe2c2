/*
 * Holds a named document style with up to five property containers: span, paragraph, table, table
 * row and table cell. Each container is created the first time it is read or set. Reads go through
 * a lookup keyed by container type. For a table style with conditional sub-styles, a read made for
 * an element inside a table cell is redirected to the sub-style that matches the cell's position
 * and the table's TableLook flags. Border reads are assembled side by side from several
 * sub-styles. The style also keeps a parent chain through BasedOn, an optional paragraph/character
 * partner through LinkedStyle, and a set of referencing elements. Every property and name change
 * is pushed to those elements and then to event subscribers, and the same set feeds the
 * ShouldSerialize decision.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Windows.Markup;
using XamlSerializer = System.Xaml.XamlServices;

using System.Collections.Specialized;
using System.ComponentModel;
using Telerik.WinForms.Documents.Layout;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinForms.RichTextEditor;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Defines an <see cref="DocumentElement"/> style. <see cref="DocumentElement"/> style can be applied on <see cref="DocumentElement"/>,
    /// and its properties will be applied implicitly when obtaining the property values for this <see cref="DocumentElement"/>.
    /// </summary>
    public class StyleDefinition : INotifyStylePropertyChange, IElementWithStyle, INotifyPropertyChanged
    {
        /// <summary>
        /// Keyed by a definition's PropertyContainerType. Each accessor goes through the public
        /// container property, whose getter creates the container on first access, so a listed type
        /// never yields null. Definitions of any other container type make the read methods return
        /// null or false.
        /// </summary>
        static readonly IDictionary<Type, Func<StyleDefinition, DocumentElementPropertiesBase>> TypeToPropertyContainerEvaluator = new Dictionary<Type, Func<StyleDefinition, DocumentElementPropertiesBase>>
        {
            { typeof(SpanProperties), s => s.SpanProperties },
            { typeof(ParagraphProperties), s => s.ParagraphProperties },
            { typeof(TableProperties), s => s.TableProperties },
            { typeof(TableCellProperties), s => s.TableCellProperties },
            { typeof(TableRowProperties), s => s.TableRowProperties }
        };

        /// <summary>
        /// Same keys as the evaluator table, but each entry assigns the backing field directly with
        /// ??, creating a container owned by this style when none exists. SetPropertyValue uses
        /// this table to find a writable container. GetAllPropertyDefinitions enumerates its
        /// values, so listing definitions creates all five containers.
        /// </summary>
        static readonly IDictionary<Type, Func<StyleDefinition, DocumentElementPropertiesBase>> TypeToPropertyContainerFactory = new Dictionary<Type, Func<StyleDefinition, DocumentElementPropertiesBase>>
        {
            { typeof(SpanProperties), s => s.spanProperties = s.spanProperties ?? new SpanProperties(s) },
            { typeof(ParagraphProperties), s => s.paragraphProperties = s.paragraphProperties ?? new ParagraphProperties(s) },
            { typeof(TableProperties), s => s.tableProperties = s.tableProperties ?? new TableProperties(s) },
            { typeof(TableCellProperties), s => s.tableCellProperties = s.tableCellProperties ?? new TableCellProperties(s) },
            { typeof(TableRowProperties), s => s.tableRowProperties = s.tableRowProperties ?? new TableRowProperties(s) }
        };

        /// <summary>
        /// Parent style. Any property this style does not set locally is inherited from it. It is
        /// assigned only through the BasedOn setter, which rejects a parent of another type and any
        /// cycle.
        /// </summary>
        StyleDefinition basedOn;
        /// <summary>
        /// Partner of the opposite paragraph/character type. The LinkedStyle setter writes this
        /// field on both partners, so each one points back at the other.
        /// </summary>
        StyleDefinition linkedStyle;
        /// <summary>
        /// Null until assigned. The Type getter reports null as StyleType.Unknown, and the setter
        /// refuses a second assignment. The copy constructor writes this field directly, bypassing
        /// that check.
        /// </summary>
        StyleType? type;
        string name;
        string displayName;
        /// <summary>
        /// Name of the parent style, exposed to the document as this style's
        /// IElementWithStyle.StyleName. The constructor starts it as an empty string, and a null
        /// parent name is stored as an empty string when the parent is renamed.
        /// </summary>
        string basedOnName;
        /// <summary>
        /// Name of the linked partner, exposed as the wrapper's StyleName. The constructor starts
        /// it as an empty string, and it becomes null when the link is removed through LinkedStyle.
        /// </summary>
        string linkedName;
        /// <summary>
        /// This class only stores it, copies it in the copy constructor and prints it in ToString.
        /// </summary>
        string nextName;
        bool isPrimary;
        bool isCustom;
        bool isDefault;
        /// <summary>
        /// Kept non-negative by the UIPriority setter. The constructor sets it to 10000.
        /// </summary>
        int uiPriority;
		
        /// <summary>
        /// Created lazily by the getters or the factory table. Once a container exists, the public
        /// setters refuse to replace it.
        /// </summary>
        SpanProperties spanProperties;
        ParagraphProperties paragraphProperties;
        TableProperties tableProperties;
        TableCellProperties tableCellProperties;
        TableRowProperties tableRowProperties;

        /// <summary>
        /// Created once in the constructor. It stands for this style's link relation as a separate
        /// IElementWithStyle, so the document can track LinkedStyleName apart from BasedOnName.
        /// </summary>
        readonly IElementWithStyle linkedStyleWrapper;
        /// <summary>
        /// Everything that uses this style: document elements, child styles, and the partner's link
        /// wrapper. These receive property and name notifications, and the count feeds
        /// ShouldSerialize. Being a HashSet, registering the same element twice keeps a single
        /// entry.
        /// </summary>
        readonly HashSet<IElementWithStyle> referencedElements;
        /// <summary>
        /// Sub-styles keyed by ConditionalTableStyleTypes. Each change to it runs
        /// ConditionalTableStylesCollection_CollectionChanged.
        /// </summary>
        readonly ConditionalTableStylesCollection conditionalTableStylesCollection;

        /// <summary>
        /// Explicit override for ShouldSerialize. While it is null, the getter computes the answer.
        /// </summary>
        bool? shouldSerialize;
        /// <summary>
        /// Indent placed before each detail line that ToString and GetPropertiesAsString produce.
        /// </summary>
        static readonly string StringIndent = "   ";

        /// <exclude />
        public event System.EventHandler<NameChangingEventArgs> NameChanged;
        /// <exclude />
        public event System.EventHandler<NameChangingEventArgs> DisplayNameChanged;
        /// <exclude />
        public event StylePropertyChangeEventHandler StylePropertyChanging;

        /// <exclude />
        public event StylePropertyChangeEventHandler StylePropertyChanged;

        /// <exclude />
        public event System.EventHandler IsPrimaryChanged;

        #region Properties

        /// <summary>
        /// Gets or sets a value representing the name of this style.
        /// </summary>
        [XamlSerializable]
        public string Name
        {
            get
            {
                // Returns the raw field, which may be null for styles built without a name.
                return name;
            }
            set
            {
                // Strings are compared by value, so assigning the same text again raises nothing.
                if (name != value)
                {
                    // The arguments are built before the field changes, so they carry both the old
                    // and the new name.
                    NameChangingEventArgs args = new NameChangingEventArgs(name, value);

                    // The field is updated before OnNameChanged runs. Referencing elements then
                    // read the new name when they resync, for example a child style re-reading
                    // BasedOn.Name.
                    name = value;

                    this.OnNameChanged(args);

                    this.OnPropertyChanged("Name");
                }
            }
        }

        /// <summary>
        /// Gets or sets the DisplayName of the StyleDefinition.
        /// </summary>
        [XamlSerializable(defaultValue: "")]
        public string DisplayName
        {
            get
            {
                // Falls back to Name when the stored display name is null or empty. With
                // displayName "" and Name "X", the getter returns "X".
                if (!String.IsNullOrEmpty(this.displayName))
                {
                    return this.displayName;
                }

                return this.Name;
            }
            set
            {
                // Compares against the raw field, not the getter. Assigning the current Name while
                // no display name is stored still counts as a change and stores it explicitly.
                if (this.displayName != value)
                {
                    NameChangingEventArgs args = new NameChangingEventArgs(this.displayName, value);
                    this.displayName = value;

                    this.OnDisplayNameChanged(args);
                    this.OnPropertyChanged("DisplayName");
                }
            }
        }

        /// <summary>
        /// Gets or sets a value, representing the name of the <see cref="StyleDefinition"/>defining the basic properties for that style.
        /// </summary>
        [XamlSerializable(defaultValue: "")]
        public string BasedOnName
        {
            get
            {
                return this.basedOnName;
            }
            set
            {
                // Assigning the same name returns without calling the document or raising
                // PropertyChanged.
                if (this.basedOnName == value)
                {
                    return;
                }

                // The document is told before and after the name changes, with this style as the
                // element. Only the name changes here: the BasedOn object is left as it is.
                if (this.Document != null)
                {
                    this.Document.OnDocumentElementStyleNameChanging(this);
                }

                this.basedOnName = value;

                if (this.Document != null)
                {
                    this.Document.OnDocumentElementStyleNameChanged(this);
                }

                // PropertyChanged is raised whether or not the style belongs to a document.
                this.OnPropertyChanged("BasedOnName");
            }
        }

        /// <summary>
        /// Gets or sets a <see cref="StyleDefinition"/>, defining the basic properties for current style.
        /// </summary>
        public StyleDefinition BasedOn
        {
            get
            {
                return this.basedOn;
            }
            set
            {
                // Throws before any state changes when the candidate has another Type or would
                // close a cycle. A null candidate passes and removes the parent.
                this.CheckIsValidBasedOnStyle(value);

                // Must run while basedOn still holds the old parent. The method reads this style's
                // current effective values as the old side and the candidate's values as the new
                // side.
                List<StylePropertyChangeEventArgs> changedProperties = this.GetChangedProperties(this.basedOn, value);

                StyleDefinition oldValue = this.basedOn;
                this.basedOn = value;
                // The name is synchronized only for a non-null parent. Setting BasedOn to null
                // keeps the previous basedOnName text.
                if (this.basedOn != null)
                {
                    this.basedOnName = this.basedOn.Name;
                }

                // For a linked paragraph style, the parent relation is mirrored onto the linked
                // character style. It is based on the new parent's linked style name, or its
                // parent name is cleared when this parent is removed. If the new parent has no
                // linked style, the partner's parent name is left unchanged.
                if (this.LinkedStyle != null && this.Type == StyleType.Paragraph)
                {
                    if (this.basedOn != null)
                    {
                        if (this.basedOn.LinkedStyle != null)
                        {
                            this.LinkedStyle.BasedOnName = this.basedOn.LinkedStyle.Name;
                        }
                    }
                    else if (this.LinkedStyle.BasedOnName != null)
                    {
                        this.LinkedStyle.BasedOnName = null;
                    }
                }

                // The document is told about the replacement together with the previous parent.
                // The property callbacks follow.
                RadDocument.OnElementStyleChanged(this.Document, this, oldValue);
                // Each property whose inherited value differs between the two parents gets its
                // ParentStylePropertyChangedCallback with the old value.
                this.CallParentStylePropertiesChanged(changedProperties);

                this.OnPropertyChanged("BasedOn");
            }
        }

        /// <summary>
        /// Gets or sets a value, representing the linked style name.
        /// </summary>
        [XamlSerializable(defaultValue: "")]
        public string LinkedStyleName
        {
            get
            {
                return this.linkedName;
            }
            set
            {
                // Assigning the same name returns without calling the document or raising
                // PropertyChanged.
                if (this.linkedName == value)
                {
                    return;
                }

                if (this.Document != null)
                {
                    // The wrapper, not this style, is passed as the element. The document thereby
                    // treats the linked name as a reference separate from BasedOnName.
                    this.Document.OnDocumentElementStyleNameChanging(this.LinkedStyleWrapper);
                }

                this.linkedName = value;

                if (this.Document != null)
                {
                    this.Document.OnDocumentElementStyleNameChanged(this.LinkedStyleWrapper);
                }

                this.OnPropertyChanged("LinkedStyleName");
            }
        }

        /// <summary>
        /// Gets or sets a <see cref="StyleDefinition"/>, defining the linked style for current style.
        /// </summary>
        /// <exception cref="InvalidOperationException">Style cannot be linked more than once.</exception>
        public StyleDefinition LinkedStyle
        {
            get
            {
                return this.linkedStyle;
            }
            set
            {
                // Compares references, so reassigning the current partner, or null when already
                // unlinked, does nothing.
                if (this.LinkedStyle == value)
                {
                    return;
                }

                // A style can't move straight from one partner to another. It must be unlinked
                // first by assigning null.
                if (this.linkedStyle != null && value != null)
                {
                    throw new InvalidOperationException("Style cannot be linked more than once.");
                }

                if (value != null)
                {
                    // Only paragraph-to-character or character-to-paragraph links pass. Any other
                    // pairing throws before anything changes.
                    this.CheckIsValidLinkedStyle(value);
                }

                // Unlinking runs through the partner's own setter. This side's field is nulled
                // first so that, when the partner in turn assigns null back to this style, that
                // nested call sees null equal to null and returns at once. The field is then
                // restored, so the callbacks below still see the old link.
                StyleDefinition oldStyle = this.linkedStyle;
                if (oldStyle != null)
                {
                    this.linkedStyle = null;
                    oldStyle.LinkedStyle = null;
                    this.linkedStyle = oldStyle;
                }

                // Properties of the partner-kind container are told before the link changes, while
                // the old partner is still reachable.
                this.OnLinkedStyleChanging();

                this.linkedStyle = value;
                if (this.linkedStyle != null)
                {
                    // The new partner gets the same before-change callbacks on its own side.
                    this.linkedStyle.OnLinkedStyleChanging();

                    StyleDefinition oldOwnerStyle = this.linkedStyle.linkedStyle;
                    // The partner's field is written directly, not through its setter, so linking
                    // does not recurse. Its previous link is kept and reported to the document as
                    // the old style of the partner's wrapper.
                    this.linkedStyle.linkedStyle = this;

                    // Both names are synchronized, so each side's LinkedStyleName names the other.
                    this.linkedName = this.linkedStyle.Name;
                    this.linkedStyle.linkedName = this.Name;

                    RadDocument.OnElementStyleChanged(this.Document, this.linkedStyle.LinkedStyleWrapper, oldOwnerStyle);

                    this.linkedStyle.OnLinkedStyleChanged();

                    // Parents are mirrored across the link. If this style has no parent name but
                    // the partner has a parent, this style takes that parent's LinkedStyleName.
                    // Otherwise, if this style has a parent, the partner takes this parent's
                    // LinkedStyleName. Example: paragraph P is based on Q, and Q is linked to
                    // QChar; linking P to PChar sets PChar.BasedOnName to "QChar".
                    if (String.IsNullOrEmpty(this.BasedOnName) && this.linkedStyle.BasedOn != null)
                    {
                        this.BasedOnName = this.linkedStyle.BasedOn.LinkedStyleName;
                    }
                    else if (this.BasedOn != null)
                    {
                        this.linkedStyle.BasedOnName = this.BasedOn.LinkedStyleName;
                    }
                }
                else
                {
                    // Unlinking clears the name to null, not to the empty string the constructor
                    // uses.
                    this.linkedName = null;
                }

                // This side's wrapper is reported to the document with the previous partner. The
                // after-change callbacks then run on this side.
                RadDocument.OnElementStyleChanged(this.Document, this.LinkedStyleWrapper, oldStyle);
                this.OnLinkedStyleChanged();

                this.OnPropertyChanged("LinkedStyle");
            }
        }

        /// <summary>
        /// Gets or sets a value, representing the next style name.
        /// </summary>
        [XamlSerializable(defaultValue: "")]
        public string NextStyleName
        {
            get
            {
                return this.nextName;
            }
            set
            {
                // No notification when the name is unchanged. No document call is made for this
                // name.
                if (this.nextName == value)
                {
                    return;
                }

                this.nextName = value;

                this.OnPropertyChanged("NextStyleName");
            }
        }

        /// <summary>
        /// Gets or sets a value, indicating whether this style is custom.
        /// </summary>
        [XamlSerializable]
        public bool IsCustom
        {
            get
            {
                return this.isCustom;
            }
            set
            {
                // PropertyChanged is raised only on an actual change.
                if (this.isCustom != value)
                {
                    this.isCustom = value;
					
                    this.OnPropertyChanged("IsCustom");
                }
            }
        }

        /// <summary>
        /// Gets or sets a value, indicating whether this style is default.
        /// </summary>
        [XamlSerializable]
        public bool IsDefault
        {
            get
            {
                return this.isDefault;
            }
            set
            {
                // PropertyChanged is raised only on an actual change.
                if (this.isDefault != value)
                {
                    this.isDefault = value;

                    this.OnPropertyChanged("IsDefault");
                }
            }
        }

        /// <summary>
        /// Gets or sets a value, indicating whether this style is primary.
        /// </summary>
        [XamlSerializable]
        public bool IsPrimary
        {
            get
            {
                return this.isPrimary;
            }
            set
            {
                // Both the IsPrimaryChanged event and PropertyChanged fire, in that order, only on
                // an actual change.
                if (this.isPrimary != value)
                {
                    this.isPrimary = value;
                    this.OnIsPrimaryChanged();
					
                    this.OnPropertyChanged("IsPrimary");
                }
            }
        }

        /// <summary>
        /// Gets or sets a value, determining the user interface priority of the current style
        /// that is used in style gallery ordering. The value must be positive.
        /// </summary>
        [XamlSerializable(defaultValue: 10000)]
        public int UIPriority
        {
            get
            {
                return uiPriority;
            }
            set
            {
                // The check compares the raw value before clamping. Setting -5 while the stored
                // value is already 0 stores 0 again and still raises PropertyChanged.
                if (this.uiPriority != value)
                {
                    // Negative values are clamped to 0, so -5 is stored as 0.
                    if (value < 0)
                    {
                        this.uiPriority = 0;
                    }
                    else
                    {
                        this.uiPriority = value;
                    }

                    this.OnPropertyChanged("UIPriority");
                }
            }
        }

        /// <exclude />
        public RadDocument Document
        {
            // Null while the style belongs to no document. The name setters and
            // OnStyleRemovedFromDocument skip their document calls in that case.
            get;
            internal set;
        }

        /// <summary>The style's identifier in the document's style list (its name).</summary>
        internal string ID
        {
            // Reads Name, so it can be null for an unnamed style.
            get { return this.Name; }
        }

        /// <summary>Whether the style is linked to a style of the type (a character style to its paragraph style ...).</summary>
        public bool HasLinkedStyleOfType(StyleType styleType)
        {
            // False when there is no partner. Otherwise the partner's Type is compared with the
            // argument.
            return this.LinkedStyle != null && this.LinkedStyle.Type == styleType;
        }

        /// <summary>
        /// The two invalidation methods and the collection-change handler act only when this is
        /// null. Styles that have an owner are skipped.
        /// </summary>
        internal StyleDefinition OwnerStyle
        {
            get;
            set;
        }

        /// <summary>
        /// Exposes the live set itself, not a copy.
        /// </summary>
        internal ICollection<IElementWithStyle> ReferencedElements
        {
            get { return this.referencedElements; }
        }

        /// <summary>
        /// Set on the linked partner while ShouldSerialize asks that partner, so the partner does
        /// not ask back.
        /// </summary>
        internal bool SuspendRecursiveShouldSerialize
        {
            get;
            set;
        }

        internal bool ShouldSerialize
        {
            get
            {
                // An explicitly assigned value takes precedence over every computed rule below.
                if (this.shouldSerialize != null)
                {
                    return (bool)this.shouldSerialize;
                }

                // Custom or default styles are always serialized.
                if (this.IsCustom || this.IsDefault)
                {
                    return true;
                }

                // The link itself puts the partner's wrapper into this set, so one entry is
                // expected from it and is not counted as real usage.
                int referncedElementsCount = 0;
                if (this.LinkedStyle != null)
                {
                    referncedElementsCount++;

                    // The partner is asked with its suspend flag raised, so it skips asking this
                    // style in turn, and the flag is lowered afterwards. Example: A is linked to
                    // B; A raises B's flag, B sees the flag and skips A, and if B reports true, A
                    // reports true as well.
                    if (!this.SuspendRecursiveShouldSerialize)
                    {
                        this.LinkedStyle.SuspendRecursiveShouldSerialize = true;
                        bool shouldSerializeLinkedStyle = this.LinkedStyle.ShouldSerialize;
                        this.LinkedStyle.SuspendRecursiveShouldSerialize = false;

                        if (shouldSerializeLinkedStyle)
                        {
                            return shouldSerializeLinkedStyle;
                        }
                    }
                }

                // A built-in style is serialized when it differs from its built-in form.
                if (BuiltInStyles.IsBuiltInStyle(this.Name) && BuiltInStyles.IsModifiedBuiltInStyle(this))
                {
                    return true;
                }

                // Serialized when something beyond the link references it. Example: a partner
                // wrapper plus one paragraph gives a count of 2, which is greater than 1, so the
                // result is true.
                return this.referencedElements.Count > referncedElementsCount;
            }
            set
            {
                this.shouldSerialize = value;
            }
        }

        /// <summary>
        /// Gets or sets a value, indicating the <see cref="StyleType"/> of this style.
        /// <exception cref="InvalidOperationException">Thrown if StyleType is already set.</exception>
        /// <exception cref="InvalidOperationException">Style type cannot be set to StyleType.Unknown.</exception>
        /// </summary>
        [XamlSerializable]
        public StyleType Type
        {
            get
            {
                // An unset type is reported as Unknown rather than throwing.
                if (!this.type.HasValue)
                {
                    return StyleType.Unknown;
                }

                return this.type.Value;
            }
            set
            {
                // The type can be set only once, including once through a typed constructor.
                if (this.type.HasValue)
                {
                    throw new InvalidOperationException("Type cannot be set more than once.");
                }

                // Unknown is refused, so the field only ever holds a real type.
                if (value == StyleType.Unknown)
                {
                    throw new InvalidOperationException("Type cannot be set to StyleType.Unknown.");
                }

                this.type = value;
				
                this.OnPropertyChanged("Type");
            }
        }

        /// <summary>
        /// Gets the span properties of this style.
        /// <remarks>
        /// <see cref="SpanProperties"/> are used when the style is applied to <see cref="Span"/> or to an element that holds span properties.
        /// </remarks>
        /// </summary>
        public SpanProperties SpanProperties
        {
            get
            {
                // Created on first read with this style as its owner. From then on the setter
                // refuses to replace it.
                if (this.spanProperties == null)
                {
                    this.spanProperties = new SpanProperties(this);
                }
                return this.spanProperties;
            }

            set
            {
                // A container created by an earlier read also counts, so a deserializer has to set
                // the container before anything reads it.
                if (this.spanProperties != null)
                {
                    throw new InvalidOperationException("SpanProperties cannot be set more than once.");
                }
                Guard.ThrowExceptionIfNull(value, "SpanProperties");
                this.spanProperties = value;
                // The assigned container is bound to this style as its owner before
                // PropertyChanged is raised.
                spanProperties.SetStyleOwner(this);
				
                this.OnPropertyChanged("SpanProperties");
            }
        }

        /// <summary>
        /// Gets the paragraph properties.
        /// </summary>
        public ParagraphProperties ParagraphProperties
        {
            get
            {
                // Created on first read with this style as its owner. From then on the setter
                // refuses to replace it.
                if (this.paragraphProperties == null)
                {
                    this.paragraphProperties = new ParagraphProperties(this);
                }
                return this.paragraphProperties;
            }

            set
            {
                // Also throws when the container was created by an earlier read. Null is refused
                // by the Guard call that follows.
                if (this.paragraphProperties != null)
                {
                    throw new InvalidOperationException("ParagraphProperties cannot be set more than once.");
                }
                Guard.ThrowExceptionIfNull(value, "ParagraphProperties");
                this.paragraphProperties = value;
                paragraphProperties.SetStyleOwner(this);
				
                this.OnPropertyChanged("ParagraphProperties");
            }
        }

        /// <summary>
        /// Gets the table properties of this style.
        /// <remarks>
        /// <see cref="TableProperties"/> are used when the style is applied to <see cref="Table"/> or to an element that holds table properties.
        /// </remarks>
        /// </summary>
        public TableProperties TableProperties
        {
            get
            {
                // Created on first read for any style type, even though the serialization view
                // exposes it only for table styles.
                if (this.tableProperties == null)
                {
                    this.tableProperties = new TableProperties(this);
                }
                return this.tableProperties;
            }

            set
            {
                // Also throws when the container was created by an earlier read. Null is refused
                // by the Guard call that follows.
                if (this.tableProperties != null)
                {
                    throw new InvalidOperationException("TableProperties cannot be set more than once.");
                }
                Guard.ThrowExceptionIfNull(value, "TableProperties");
                this.tableProperties = value;
                tableProperties.SetStyleOwner(this);
				
                this.OnPropertyChanged("TableProperties");
            }
        }

        /// <summary>
        /// Gets the table row properties of this style.
        /// <remarks>
        /// <see cref="TableRowProperties"/> are used when the style is applied to <see cref="TableRow"/> or to an element that holds row properties.
        /// </remarks>
        /// </summary>
        public TableRowProperties TableRowProperties
        {
            get
            {
                // Created on first read with this style as its owner. From then on the setter
                // refuses to replace it.
                if (this.tableRowProperties == null)
                {
                    this.tableRowProperties = new TableRowProperties(this);
                }
                return this.tableRowProperties;
            }

            set
            {
                // Also throws when the container was created by an earlier read. Null is refused
                // by the Guard call that follows.
                if (this.tableRowProperties != null)
                {
                    throw new InvalidOperationException("TableRowProperties cannot be set more than once.");
                }
                Guard.ThrowExceptionIfNull(value, "TableRowProperties");
                this.tableRowProperties = value;
                tableRowProperties.SetStyleOwner(this);
				
                this.OnPropertyChanged("TableRowProperties");
            }
        }

        /// <summary>
        /// Gets the table cell properties of this style.
        /// <remarks>
        /// <see cref="TableCellProperties"/> are used when the style is applied to <see cref="TableCell"/> or to an element that holds cell properties.
        /// </remarks>
        /// </summary>
        public TableCellProperties TableCellProperties
        {
            get
            {
                // Created on first read with this style as its owner. From then on the setter
                // refuses to replace it.
                if (this.tableCellProperties == null)
                {
                    this.tableCellProperties = new TableCellProperties(this);
                }
                return this.tableCellProperties;
            }

            set
            {
                // Also throws when the container was created by an earlier read. Null is refused
                // by the Guard call that follows.
                if (this.tableCellProperties != null)
                {
                    throw new InvalidOperationException("TableCellProperties cannot be set more than once.");
                }
                Guard.ThrowExceptionIfNull(value, "TableCellProperties");
                this.tableCellProperties = value;
                tableCellProperties.SetStyleOwner(this);
				
                this.OnPropertyChanged("TableCellProperties");
            }
        }

        /// <summary>
        /// CopyPropertiesFrom copies this value. Nothing else in this class reads it.
        /// </summary>
        internal string CurrentStyleName { get; set; }

        /// <summary>
        /// Get the custom formating per conditional table style types.
        /// </summary>
        public ConditionalTableStylesCollection ConditionalTableStylesCollection
        {
            // The collection is created in the constructor and never replaced. Its
            // CollectionChanged event is subscribed there.
            get { return this.conditionalTableStylesCollection; }
        }

        /// <exclude />
        public event PropertyChangedEventHandler PropertyChanged;

        #endregion

        /// <summary>
        /// Seen as an element with a style, a style's own "style" is its parent. StyleName maps to
        /// BasedOnName, and Style maps to BasedOn.
        /// </summary>
        string IElementWithStyle.StyleName
        {
            get
            {
                return this.BasedOnName;
            }
            set
            {
                this.BasedOnName = value;
            }
        }

        StyleDefinition IElementWithStyle.Style
        {
            get
            {
                return this.BasedOn;
            }
            set
            {
                this.BasedOn = value;
            }
        }

        /// <summary>
        /// Passed to the document and to parent styles wherever the link relation, rather than the
        /// parent relation, is meant.
        /// </summary>
        internal IElementWithStyle LinkedStyleWrapper
        {
            get
            {
                return this.linkedStyleWrapper;
            }
        }

        /// <summary>
        /// Changes that a parent is about to make need no action here. Only the completed change is
        /// handled.
        /// </summary>
        void IElementWithStyle.StylePropertyChanging(object sender, StylePropertyChangeEventArgs args)
        {
        }

        void IElementWithStyle.StylePropertyChanged(object sender, StylePropertyChangeEventArgs args)
        {
            // A parent's property change matters only for properties this style does not set
            // locally. The handler filters on that.
            this.BasedOn_StylePropertyChanged(sender, args);
        }

        void IElementWithStyle.StyleNameChanged()
        {
            // Runs when the parent is renamed, because the parent calls StyleNameChanged on each
            // referrer. A null parent name is stored as an empty string.
            this.basedOnName = this.BasedOn.Name ?? string.Empty;
        }

        /// <summary>
        /// Presents the outer style's link relation as its own element. Its StyleName and Style are
        /// the outer style's LinkedStyleName and LinkedStyle, and it is the entry a partner style
        /// keeps in its referenced set.
        /// </summary>
        private class LinkedStyleElementWrapper : IElementWithStyle
        {
            private StyleDefinition style;

            /// <summary>
            /// GetStyleTypeForElement reads this to report the opposite of the owner's type for the
            /// wrapper.
            /// </summary>
            public StyleDefinition OwnerStyle { get { return this.style; } }

            public LinkedStyleElementWrapper(StyleDefinition style)
            {
                this.style = style;
            }

            string IElementWithStyle.StyleName
            {
                get
                {
                    // Reads the outer style's linked name, which may be null after an unlink.
                    return this.style.LinkedStyleName;
                }
                set
                {
                    // Goes through LinkedStyleName, so the document name-change hooks run with
                    // this wrapper.
                    this.style.LinkedStyleName = value;
                }
            }

            StyleDefinition IElementWithStyle.Style
            {
                get
                {
                    // The outer style's current partner, or null.
                    return this.style.LinkedStyle;
                }
                set
                {
                    // A resolved style of the wrong type is not linked: the outer style's
                    // LinkedStyleName is cleared instead of throwing as the LinkedStyle setter
                    // would. Example: a paragraph style resolved against another paragraph style
                    // ends with a null linked name and an unchanged link. A null value falls
                    // through and unlinks.
                    if (value != null)
                    {
                        if (
                            (this.style.Type == StyleType.Paragraph && value.Type != StyleType.Character)
                            ||
                            (this.style.Type == StyleType.Character && value.Type != StyleType.Paragraph)
                            )
                        {
                            this.style.LinkedStyleName = null;
                            return;
                        }
                    }

                    // Goes through the full LinkedStyle setter, including its rule that a second
                    // link throws.
                    this.style.LinkedStyle = value;
                }
            }

            void IElementWithStyle.OnStyleRemovedFromDocument()
            {
                // When the partner leaves the document, the outer style is unlinked through the
                // normal setter, which also unlinks the partner's side.
                this.style.LinkedStyle = null;
            }

            void IElementWithStyle.StyleNameChanged()
            {
                // Runs when the partner is renamed. The outer style's stored linked name is
                // resynced directly, and null becomes an empty string.
                this.style.linkedName = this.style.LinkedStyle.Name ?? string.Empty;
            }

            /// <summary>
            /// Property changes of the partner don't reach the outer style through this path.
            /// OnStylePropertyChanged forwards them separately for character styles.
            /// </summary>
            void IElementWithStyle.StylePropertyChanging(object sender, StylePropertyChangeEventArgs args)
            {

            }

            /// <summary>
            /// Left empty, like the changing handler above, so the wrapper ignores completed
            /// property changes too.
            /// </summary>
            void IElementWithStyle.StylePropertyChanged(object sender, StylePropertyChangeEventArgs args)
            {

            }
        }

        #region Node Properties

        /// <exclude />
        [XamlCompositePropertySerializable]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public SpanProperties SpanStyle
        {
            get
            {
                // Serialization view: no container, or an empty one, yields null, so nothing is
                // written. The setter goes through SpanProperties and its rule that a container
                // can be set only once.
                if (this.spanProperties == null || this.spanProperties.IsEmpty)
                {
                    return null;
                }

                return this.spanProperties;
            }
            set
            {
                this.SpanProperties = value;
            }
        }

        /// <exclude />
        [XamlCompositePropertySerializable]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public ParagraphProperties ParagraphStyle
        {
            get
            {
                // Null when there is no container or it is empty, so empty paragraph formatting is
                // not serialized.
                if (this.paragraphProperties == null || this.paragraphProperties.IsEmpty)
                {
                    return null;
                }

                return this.paragraphProperties;
            }
            set
            {
                // Goes through ParagraphProperties, so it throws if the container already exists.
                this.ParagraphProperties = value;
            }
        }

        /// <exclude />
        [XamlCompositePropertySerializable]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public TableProperties TableStyle
        {
            get
            {
                // Only table styles expose their table container for serialization. Other types
                // return null even when table values are set.
                if (this.Type != StyleType.Table)
                {
                    return null;
                }

                // An existing but empty container is also treated as absent.
                if (this.tableProperties == null || this.tableProperties.IsEmpty)
                {
                    return null;
                }

                return this.tableProperties;
            }
            set
            {
                // Goes through TableProperties, so it throws if the container already exists.
                this.TableProperties = value;
            }
        }

        /// <exclude />
        [XamlCompositePropertySerializable]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public TableCellProperties TableCellStyle
        {
            get
            {
                // Only table styles expose their cell container for serialization.
                if (this.Type != StyleType.Table)
                {
                    return null;
                }

                if (this.tableCellProperties == null || this.tableCellProperties.IsEmpty)
                {
                    return null;
                }

                return this.tableCellProperties;
            }
            set
            {
                // Goes through TableCellProperties, so it throws if the container already exists.
                this.TableCellProperties = value;
            }
        }

        /// <exclude />
        [XamlCompositePropertySerializable]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public TableRowProperties TableRowStyle
        {
            get
            {
                // Only table styles expose their row container for serialization.
                if (this.Type != StyleType.Table)
                {
                    return null;
                }

                if (this.tableRowProperties == null || this.tableRowProperties.IsEmpty)
                {
                    return null;
                }

                return this.tableRowProperties;
            }
            set
            {
                // Goes through TableRowProperties, so it throws if the container already exists.
                this.TableRowProperties = value;
            }
        }

        /// <exclude />
        [XamlCompositePropertySerializable]
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public List<ConditionalTableStyleInfo> ConditionalTableStylesList
        {
            // The constructor initializes it to an empty list. Nothing else in this class reads or
            // writes it.
            get; set;
        }
        #endregion

        /// <summary>
        /// Initializes a new instance of the <see cref="StyleDefinition"/> class.
        /// </summary>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public StyleDefinition()
        {
            // Both names start empty, which matches the "" default declared for their
            // serialization.
            this.basedOnName = string.Empty;
            this.linkedName = string.Empty;

            // The wrapper, the referenced set and the conditional collection are created before
            // anything can raise notifications that would use them.
            this.linkedStyleWrapper = new LinkedStyleElementWrapper(this);
            this.referencedElements = new HashSet<IElementWithStyle>();
            this.conditionalTableStylesCollection = new ConditionalTableStylesCollection(this);
            // Subscribing here means every later Add or Remove on the collection triggers
            // re-announcement for table styles.
            this.conditionalTableStylesCollection.CollectionChanged += this.ConditionalTableStylesCollection_CollectionChanged;
            this.ConditionalTableStylesList = new List<ConditionalTableStyleInfo>();
			
            // isPrimary is assigned through the field, so IsPrimaryChanged does not fire. IsCustom
            // and UIPriority go through their setters while no handler can yet be attached. A new
            // style is therefore custom, primary, priority 10000, and without a type.
            this.isPrimary = true;
            this.IsCustom = true;
            this.UIPriority = 10000;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StyleDefinition"/> class.
        /// </summary>
        /// <exception cref="InvalidOperationException">Style type cannot be set to StyleType.Unknown.</exception>
        public StyleDefinition(StyleType styleType)
            : this()
        {
            // The Type setter throws for StyleType.Unknown.
            this.Type = styleType;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StyleDefinition"/> class.
        /// </summary>
        /// <exception cref="InvalidOperationException">Style type cannot be set to StyleType.Unknown.</exception>
        public StyleDefinition(string name, StyleType styleType)
            : this(styleType)
        {
            // Assigned after the type, through the Name setter and its notifications.
            this.Name = name;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StyleDefinition"/> class.
        /// </summary>
        public StyleDefinition(DocumentElement element)
            : this()
        {
            // The style type comes from the kind of the element's properties container. Span
            // properties give Character, paragraph properties Paragraph, table properties Table,
            // and document properties Default. Any other kind gives no type and the constructor
            // throws.
            StyleType? styleType = GetStyleTypeForElement(element.Properties);
            if (styleType != null)
            {
                this.Type = styleType.Value;

                return;
            }

            throw new InvalidOperationException("DocumentElement of type " + element.GetType().Name + " does not supports styles");
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StyleDefinition"/> class.
        /// </summary>
        public StyleDefinition(string name, DocumentElement element)
            : this(element)
        {
            // Assigned after the element constructor has set the type.
            this.Name = name;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="StyleDefinition"/> class. This constructor creates new style definition with the same properties as its parameter.
        /// Name of the specified style won't be copied.
        /// </summary>
        /// <param name="styleDefinition">StyleDefinition to copy the properties from.</param>
        public StyleDefinition(StyleDefinition styleDefinition)
            : this()
        {
            // The type is copied through the field, so an untyped source gives an untyped copy
            // without tripping the setter. The name and the other scalar settings follow through
            // their setters. The new style has no Document yet, so the name setters make no
            // document calls.
            this.type = styleDefinition.type;
            this.Name = styleDefinition.Name;
            // The DisplayName getter falls back to Name. A source with no display name therefore
            // gives a copy whose display name is stored explicitly as the source's name.
            this.DisplayName = styleDefinition.DisplayName;
            // Only the parent and partner names are copied. The copy's BasedOn and LinkedStyle
            // objects stay null.
            this.BasedOnName = styleDefinition.BasedOnName;
            this.LinkedStyleName = styleDefinition.LinkedStyleName;
            this.NextStyleName = styleDefinition.NextStyleName;
            this.IsCustom = styleDefinition.IsCustom;
            this.IsDefault = styleDefinition.IsDefault;
            this.IsPrimary = styleDefinition.IsPrimary;
            this.UIPriority = styleDefinition.UIPriority;

            // Property values are copied into this style's containers, and then each conditional
            // sub-style is deep-copied with this same constructor.
            this.CopyPropertiesFrom(styleDefinition);
            this.CopyConditionalTableStyles(styleDefinition);
        }

        /// <summary>
        /// This method should only be used internally and should not be called directly. Use the strongly typed properties instead.
        /// </summary>
        public object GetPropertyValue(IStylePropertyDefinition propertyDefinition, DocumentElement initialValueEvaluationCaller = null)
        {
            // The container is chosen by the definition's PropertyContainerType. An unmapped type
            // returns null.
            Func<StyleDefinition, DocumentElementPropertiesBase> getter;

            if (TypeToPropertyContainerEvaluator.TryGetValue(propertyDefinition.PropertyContainerType, out getter))
            {
                StyleDefinition s = this;

                // Redirection applies only to table styles that have at least one conditional
                // sub-style, and only when the read is made on behalf of an element.
                if (this.Type == StyleType.Table)
                {
                    if (this.ConditionalTableStylesCollection.Count > 0)
                    {
                        if (initialValueEvaluationCaller != null)
                        {
                            // Cell borders are assembled side by side from several sub-styles. The
                            // result is returned as is, including null when no sub-style supplies
                            // a border; this style's own value is not consulted in that case.
                            if (propertyDefinition == TableCell.BordersProperty)
                            {
                                TableCellBorders borders = this.GetTableCellBordersFromProperConditionalTableStyleDefinition(propertyDefinition, initialValueEvaluationCaller);
                                return borders;
                            }
                            else
                            {
                                // Other properties are read from the first matching sub-style that
                                // sets the property locally. When none does, this style is read.
                                var properConditionalS = this.GetProperConditionalTableStyleDefinition(propertyDefinition, initialValueEvaluationCaller);
                                if (properConditionalS != null)
                                {
                                    s = properConditionalS;
                                }
                            }
                        }
                    }
                }

                DocumentElementPropertiesBase properties = getter(s);
                if (properties != null)
                {
                    // The chosen container resolves the value, and the calling element is passed
                    // along.
                    return properties.GetPropertyValue(propertyDefinition, initialValueEvaluationCaller);
                }
            }
            return null;
        }

        /// <summary>
        /// This method should only be used internally and should not be called directly. Use the strongly typed properties instead.
        /// </summary>
        public StylePropertyBase GetProperty(IStylePropertyDefinition propertyDefinition)
        {
            // Returns the property object itself, not its value. Unmapped container types give
            // null.
            Func<StyleDefinition, DocumentElementPropertiesBase> getter;

            if (TypeToPropertyContainerEvaluator.TryGetValue(propertyDefinition.PropertyContainerType, out getter))
            {
                DocumentElementPropertiesBase properties = getter(this);
                if (properties != null)
                {
                    return properties.GetStyleProperty(propertyDefinition);
                }
            }
            return null;
        }

        /// <summary>
        /// This method should only be used internally and should not be called directly. Use the strongly typed properties instead.
        /// </summary>
        public void SetPropertyValue(IStylePropertyDefinition propertyDefinition, object newValue)
        {
            // The value is converted to the definition's type first. A value that can't be
            // converted throws InvalidOperationException before anything changes.
            newValue = EnsureProperValueType(propertyDefinition, newValue);

            Func<StyleDefinition, DocumentElementPropertiesBase> getter;
            // The factory table creates the container if needed. An unmapped container type leaves
            // the getter null, and the Guard call throws with the message passed to it.
            TypeToPropertyContainerFactory.TryGetValue(propertyDefinition.PropertyContainerType, out getter);
            Guard.ThrowExceptionIfNull(getter, "This property cannot be set in style.");

            DocumentElementPropertiesBase properties = getter(this);
            // ClearPropertyValue also arrives here, with null as the new value.
            properties.SetPropertyValue(propertyDefinition, newValue);
        }

        /// <summary>
        /// This method should only be used internally and should not be called directly. Use the strongly typed properties instead.
        /// </summary>
        public bool IsPropertySet(IStylePropertyDefinition propertyDefinition)
        {
            Func<StyleDefinition, DocumentElementPropertiesBase> getter;

            if (TypeToPropertyContainerEvaluator.TryGetValue(propertyDefinition.PropertyContainerType, out getter))
            {
                DocumentElementPropertiesBase properties = getter(this);
                if (properties != null)
                {
                    var styleProperty = properties.GetStyleProperty(propertyDefinition);
                    // Only a value set on this style itself counts. Inherited or default values
                    // give false.
                    return styleProperty.ValueSource == RadValueSource.Local;
                }
            }

            return false;
        }

        /// <summary>
        /// This method should only be used internally and should not be called directly. Use the strongly typed properties instead.
        /// </summary>
        public void ClearPropertyValue(IStylePropertyDefinition property)
        {
            // Passes null through SetPropertyValue, so the conversion step is skipped.
            this.SetPropertyValue(property, null);
        }

        /// <summary>
        /// Clears all style properties.
        /// </summary>
        public void Clear()
        {
            // Listing the definitions creates any missing containers, and every definition they
            // list is then cleared.
            foreach (IStylePropertyDefinition prop in this.GetAllPropertyDefinitions())
            {
                this.ClearPropertyValue(prop);
            }
        }

        /// <summary>
        /// Maps an element to the style type it expects. A wrapper reports the opposite of its
        /// owner's type because it stands for the linked partner: a paragraph style's wrapper asks
        /// for a character style. Anything unmapped returns null.
        /// </summary>
        public static StyleType? GetStyleTypeForElement(IElementWithStyle element)
        {
            if (element is SpanProperties)
            {
                return StyleType.Character;
            }
            else if (element is ParagraphProperties)
            {
                return StyleType.Paragraph;
            }
            else if (element is TableProperties)
            {
                return StyleType.Table;
            }
            else if (element is DocumentProperties)
            {
                return StyleType.Default;
            }
            else if (element is StyleDefinition)
            {
                // A style used as an element expects a parent of its own type, matching the check
                // in CheckIsValidBasedOnStyle.
                return ((StyleDefinition)element).Type;
            }
            else if (element is LinkedStyleElementWrapper)
            {
                var styleType = ((LinkedStyleElementWrapper)element).OwnerStyle.Type;
                if (styleType == StyleType.Paragraph)
                {
                    return StyleType.Character;
                }
                if (styleType == StyleType.Character)
                {
                    return StyleType.Paragraph;
                }

                // Wrappers of table or default styles report no type.
                return null;
            }

            return null;
        }

        /// <summary>
        /// Copies the properties from the supplied <paramref name="fromStyleDefinition"/>.
        /// </summary>
        /// <remarks>
        /// Properties that are set in <paramref name="fromStyleDefinition"/> will be overwritten.
        /// </remarks>
        /// <param name="fromStyleDefinition">The source style definition.</param>
        public void CopyPropertiesFrom(StyleDefinition fromStyleDefinition)
        {
            // Only source containers that exist are copied. The target containers are reached
            // through the public getters, so copying creates all five on this style.
            Action<DocumentElementPropertiesBase, DocumentElementPropertiesBase> copyPropertiesAction =
                (toProps, fromProps) =>
                {
                    if (fromProps != null)
                    {
                        toProps.CopyPropertiesFrom(fromProps);
                    }
                };

            this.ApplyActionToPropertyContainers(fromStyleDefinition, copyPropertiesAction);
            // CurrentStyleName is copied along with the property values.
            this.CurrentStyleName = fromStyleDefinition.CurrentStyleName;
        }

        internal void CopyConditionalTableStyles(StyleDefinition fromStyleDefinition)
        {
            // Each sub-style is deep-copied with the copy constructor. For a top-level table
            // style, each Add raises CollectionChanged and re-announces the conditional values.
            foreach (var type in fromStyleDefinition.ConditionalTableStylesCollection.Keys)
            {
                this.ConditionalTableStylesCollection.Add(type, new StyleDefinition(fromStyleDefinition.ConditionalTableStylesCollection[type]));
            }
        }

        /// <summary>
        /// Merges the properties with the properties of <paramref name="definitionToMergeWith"/>.
        /// </summary>
        /// <remarks>
        /// Properties that are set in <paramref name="definitionToMergeWith"/> will override the local ones.
        /// That means that if a property is set both in <paramref name="definitionToMergeWith"/> and in current <see cref="StyleDefinition"/>,
        /// the one in <paramref name="definitionToMergeWith"/> wins.
        /// </remarks>
        /// <param name="definitionToMergeWith">The style definition to merge with.</param>
        public void MergePropertiesWith(StyleDefinition definitionToMergeWith)
        {
            // Merge semantics belong to the containers. Source containers that were never created
            // are skipped.
            Action<DocumentElementPropertiesBase, DocumentElementPropertiesBase> mergePropertiesAction =
                (toProps, fromProps) =>
                {
                    if (fromProps != null)
                    {
                        toProps.MergePropertiesWith(fromProps);
                    }
                };

            this.ApplyActionToPropertyContainers(definitionToMergeWith, mergePropertiesAction);
        }

        /// <summary>
        /// Gets the difference between old style style properties and the given style's style properties.
        /// </summary>
        internal static IEnumerable<StylePropertyChangeEventArgs> GetDifference(StyleDefinition oldStyle, StyleDefinition newStyle)
        {
            // The definitions of both styles are united, and each is compared by effective value.
            // Either style may be null, in which case all of its values count as null.
            List<StylePropertyChangeEventArgs> changedProperties = new List<StylePropertyChangeEventArgs>();

            var oldStyleProperties = oldStyle == null ? null : oldStyle.GetAllPropertyDefinitions();
            var newStyleProperties = newStyle == null ? null : newStyle.GetAllPropertyDefinitions();

            var changedDefinitions = new HashSet<IStylePropertyDefinition>();
            if (newStyle != null)
            {
                foreach (IStylePropertyDefinition definition in newStyleProperties)
                {
                    changedDefinitions.Add(definition);
                }
            }

            if (oldStyle != null)
            {
                foreach (IStylePropertyDefinition definition in oldStyleProperties)
                {
                    changedDefinitions.Add(definition);
                }
            }

            foreach (IStylePropertyDefinition definition in changedDefinitions)
            {
                object oldValue = oldStyle == null ? null : oldStyle.GetPropertyValue(definition);
                object newValue = newStyle == null ? null : newStyle.GetPropertyValue(definition);

                // Two non-null values are compared with Equals, so separately boxed equal numbers
                // do not count as changed.
                if (oldValue != null && newValue != null)
                {
                    if (!oldValue.Equals(newValue))
                    {
                        changedProperties.Add(new StylePropertyChangeEventArgs(definition, oldValue, newValue));
                    }
                }
                else if (oldValue != newValue)
                {
                    changedProperties.Add(new StylePropertyChangeEventArgs(definition, oldValue, newValue));
                }
            }

            // Changes in conditional sub-styles are appended, each tagged with its conditional
            // type.
            var conditionalTableStylesPropertiesChanged = GetChangedConditionalTableStyleProperties(oldStyle, newStyle);
            changedProperties.AddRange(conditionalTableStylesPropertiesChanged);

            return changedProperties;
        }

        static List<StylePropertyChangeEventArgs> GetChangedConditionalTableStyleProperties(StyleDefinition oldStyle, StyleDefinition newStyle)
        {
            List<StylePropertyChangeEventArgs> conditionalStylesChangedProperties = new List<StylePropertyChangeEventArgs>();
            // Skipped entirely when neither style has conditional sub-styles.
            if (
                (oldStyle != null && oldStyle.ConditionalTableStylesCollection.Count > 0) ||
                (newStyle != null && newStyle.ConditionalTableStylesCollection.Count > 0)
               )
            {
                // The union of conditional types from both styles.
                var changedTableStyleDefinition = GetMergedConditionalTableStyleTypes(oldStyle, newStyle);
                foreach (var changedConditionalTableStyleType in changedTableStyleDefinition)
                {
                    // A type present on both sides is compared with GetDifference, recursively. A
                    // type present only in the old style reports every definition of that
                    // sub-style as going to null.
                    if (oldStyle != null && oldStyle.ConditionalTableStylesCollection.Keys.Contains(changedConditionalTableStyleType))
                    {
                        var oldConditionalStyleInfo = oldStyle.ConditionalTableStylesCollection[changedConditionalTableStyleType];
                        if (newStyle != null && newStyle.ConditionalTableStylesCollection.Keys.Contains(changedConditionalTableStyleType))
                        {
                            var newConditionalStyleInfo = newStyle.ConditionalTableStylesCollection[changedConditionalTableStyleType];
                            var differences = GetDifference(oldConditionalStyleInfo, newConditionalStyleInfo);
                            foreach (var difference in differences)
                            {
                                AddConditionalStyleChangedProperty(difference.PropertyDefinition, difference.OldValue, difference.NewValue, changedConditionalTableStyleType, conditionalStylesChangedProperties);
                            }
                        }
                        else
                        {
                            var oldProperties = oldStyle.ConditionalTableStylesCollection[changedConditionalTableStyleType].GetAllPropertyDefinitions();
                            foreach (var oldProperty in oldProperties)
                            {
                                var value = oldConditionalStyleInfo.GetPropertyValue(oldProperty);
                                AddConditionalStyleChangedProperty(oldProperty, value, null, changedConditionalTableStyleType, conditionalStylesChangedProperties);
                            }
                        }
                    }
                    else
                    {
                        // A type present only in the new style reports its definitions as coming
                        // from null.
                        if (newStyle != null && newStyle.ConditionalTableStylesCollection.Keys.Contains(changedConditionalTableStyleType))
                        {
                            var newProperties = newStyle.ConditionalTableStylesCollection[changedConditionalTableStyleType].GetAllPropertyDefinitions();
                            foreach (var newProperty in newProperties)
                            {
                                var value = newStyle.GetPropertyValue(newProperty);
                                AddConditionalStyleChangedProperty(newProperty, null, value, changedConditionalTableStyleType, conditionalStylesChangedProperties);
                            }
                        }
                    }
                }
            }

            return conditionalStylesChangedProperties;

        }

        static void AddConditionalStyleChangedProperty(IStylePropertyDefinition property, object oldValue, object newValue, ConditionalTableStyleTypes conditionalTableStyleType, List<StylePropertyChangeEventArgs> conditionalStylesChangedProperties)
        {
            // The list is scanned for an existing entry with the same definition and conditional
            // type. The first one recorded wins, and later duplicates are dropped.
            var exists = conditionalStylesChangedProperties
                .Where(s => s.PropertyDefinition == property && s.ConditionalTableStyleType == conditionalTableStyleType)
                .FirstOrDefault();

            if (exists == null)
            {
                conditionalStylesChangedProperties.Add(new StylePropertyChangeEventArgs(property, oldValue, newValue, conditionalTableStyleType));
            }
        }

        static IEnumerable<ConditionalTableStyleTypes> GetMergedConditionalTableStyleTypes(StyleDefinition oldStyle, StyleDefinition newStyle)
        {
            // Set union, so a type present in both styles appears once.
            HashSet<ConditionalTableStyleTypes> conditionalTypes = new HashSet<ConditionalTableStyleTypes>();
            if (oldStyle != null)
            {
                foreach (ConditionalTableStyleTypes key in oldStyle.ConditionalTableStylesCollection.Keys)
                {
                    conditionalTypes.Add(key);
                }
            }
            if (newStyle != null)
            {
                foreach (ConditionalTableStyleTypes key in newStyle.ConditionalTableStylesCollection.Keys)
                {
                    conditionalTypes.Add(key);
                }
            }

            return conditionalTypes;
        }

        List<StylePropertyChangeEventArgs> GetChangedProperties(StyleDefinition oldBasedOn, StyleDefinition newBasedOn)
        {
            // Compares the candidate parent with what this style shows now. It must run before
            // basedOn changes.
            List<StylePropertyChangeEventArgs> changedProperties = new List<StylePropertyChangeEventArgs>();

            var oldBasedOnProperties = oldBasedOn == null ? null : oldBasedOn.GetAllPropertyDefinitions();
            var newBasedOnProperties = newBasedOn == null ? null : newBasedOn.GetAllPropertyDefinitions();

            var changedDefinitions = new HashSet<IStylePropertyDefinition>();
            if (newBasedOn != null)
            {
                foreach (IStylePropertyDefinition definition in newBasedOnProperties)
                {
                    changedDefinitions.Add(definition);
                }
            }

            if (oldBasedOn != null)
            {
                foreach (IStylePropertyDefinition definition in oldBasedOnProperties)
                {
                    changedDefinitions.Add(definition);
                }
            }

            foreach (IStylePropertyDefinition definition in changedDefinitions)
            {
                // Properties set locally on this style can't change with the parent, so they are
                // skipped.
                if (this.GetLocalPropertyValue(definition) == null)
                {
                    // The old side is this style's current effective value, which still reflects
                    // the old parent.
                    object oldValue = this.GetPropertyValue(definition);
                    object newValue = newBasedOn == null ? null : newBasedOn.GetPropertyValue(definition);

                    // A difference between the two values produces an entry carrying the old
                    // value. CallParentStylePropertiesChanged later hands that value to the
                    // property.
                    if (oldValue != newValue)
                    {
                        changedProperties.Add(new StylePropertyChangeEventArgs(definition, oldValue, newValue));
                    }
                }
            }

            return changedProperties;
        }

        /// <summary>
        /// A lazy iterator over every definition each container lists, whether or not it is set.
        /// Going through the factory table creates all five containers on this style.
        /// </summary>
        IEnumerable<IStylePropertyDefinition> GetAllPropertyDefinitions()
        {
            foreach (var getter in StyleDefinition.TypeToPropertyContainerFactory.Values)
            {
                var properties = getter(this);
                foreach (var property in properties.StyleProperties)
                {
                    yield return property.PropertyDefinition;
                }
            }
        }

        object GetLocalPropertyValue(IStylePropertyDefinition propertyDefinition)
        {
            Func<StyleDefinition, DocumentElementPropertiesBase> getter;

            if (TypeToPropertyContainerEvaluator.TryGetValue(propertyDefinition.PropertyContainerType, out getter))
            {
                DocumentElementPropertiesBase properties = getter(this);
                if (properties != null)
                {
                    // Returns only a value stored on this style itself. Null means nothing local,
                    // so the caller treats the property as inherited.
                    return properties.GetLocalPropertyValue(propertyDefinition);
                }
            }

            return null;
        }

        void ApplyActionToPropertyContainers(
            StyleDefinition fromStyleDefinition,
            Action<DocumentElementPropertiesBase, DocumentElementPropertiesBase> action)
        {
            // A null source does nothing, so copying or merging from null leaves this style
            // unchanged.
            if (fromStyleDefinition == null)
            {
                return;
            }

            // Targets are reached through the public getters and are created on demand. Sources
            // are read from the raw fields and may be null, which the actions skip.
            action(this.SpanProperties, fromStyleDefinition.spanProperties);
            action(this.ParagraphProperties, fromStyleDefinition.paragraphProperties);
            action(this.TableProperties, fromStyleDefinition.tableProperties);
            action(this.TableRowProperties, fromStyleDefinition.tableRowProperties);
            action(this.TableCellProperties, fromStyleDefinition.tableCellProperties);
        }

        static object EnsureProperValueType(IStylePropertyDefinition propertyDefinition, object newValue )
        {
            // Null passes through unchanged, so clearing never converts.
            if (newValue != null)
            {
                Type valueType = propertyDefinition.PropertyValueType;
                // A nullable definition type is unwrapped, so a double? property accepts a plain
                // double.
                Type underlyingType = Nullable.GetUnderlyingType(valueType) ?? valueType;

                // Values already of the right type are returned as they are. Others go through
                // Convert.ChangeType with no format provider, which uses the current culture.
                // Example: int 12 for a double property becomes 12.0.
                if (!underlyingType.IsInstanceOfType(newValue))
                {
                    try
                    {
                        newValue = Convert.ChangeType(newValue, underlyingType, (IFormatProvider)null);
                    }
                    catch
                    {
                        // Every conversion failure is reported as InvalidOperationException naming
                        // the target type. The original exception is not attached.
                        throw new InvalidOperationException("Invalid property assignment. New value must be of type " + underlyingType.FullName);
                    }
                }
            }
            return newValue;
        }

        void CheckIsValidBasedOnStyle(StyleDefinition basedOn)
        {
            // Null is allowed, meaning no parent.
            if (basedOn == null)
            {
                return;
            }

            // Parent and child must share a type. A paragraph style can't be based on a character
            // style.
            if (Type != basedOn.Type)
            {
                throw new InvalidOperationException(string.Format("Style of type {0} can not be based on style of type {1}.", Type, basedOn.Type));
            }

            // Checked after the type, so a cycle between styles of different types is reported as
            // a type error.
            if (HasCycles(basedOn) == true)
            {
                throw new InvalidOperationException("Cannot have cyclic style inheritance!");
            }
        }

        void CheckIsValidLinkedStyle(StyleDefinition linkedStyle)
        {
            if (linkedStyle == null)
            {
                return;
            }

            // Only a paragraph style paired with a character style, in either direction, is
            // accepted. Every other combination, including two styles of the same type, throws.
            if (
                (this.Type == StyleType.Paragraph && linkedStyle.Type == StyleType.Character)
                ||
                (this.Type == StyleType.Character && linkedStyle.Type == StyleType.Paragraph)
                )
            {
                return;
            }

            throw new InvalidOperationException(string.Format("Style of type {0} can not have linked style of type {1}.", this.Type, linkedStyle.Type));
        }

        bool HasCycles(StyleDefinition newBasedOn)
        {
            if (newBasedOn == null)
            {
                return false;
            }

            // Walks up from the candidate through the basedOn fields. Reaching this style means
            // the link would close a loop. Example: A is based on B; setting B.BasedOn = A visits
            // A and then A's parent B, which is this style, so the answer is true. Setting
            // A.BasedOn = A stops at the first step.
            StyleDefinition iterator = newBasedOn;
            while (iterator != null)
            {
                if (iterator == this)
                {
                    return true;
                }

                iterator = iterator.basedOn;
            }

            return false;
        }

        /// <summary>
        /// Returns the first conditional sub-style that locally sets the property, checked in this
        /// order: corners, first or last row, first or last column, column bands, then row bands.
        /// It returns null when the style or TableLook is null, or when nothing matches.
        /// </summary>
        internal static StyleDefinition GetProperConditionalTableStyleDefinition(StyleDefinition style, TableLook tableLook, IStylePropertyDefinition propertyDefinition, int cellRow, int cellCol, int totalRows, int totalCols)
        {
            StyleDefinition returnValue = null;
            if (style != null && tableLook != null)
            {
                // These presence flags are passed to the banding helpers, which need to know
                // whether first or last rows and columns are styled separately.
                bool containsConditionalTableStyleType_FirstRow = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.FirstRow);
                bool containsConditionalTableStyleType_LastRow = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.LastRow);
                bool containsConditionalTableStyleType_FirstColumn = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.FirstColumn);
                bool containsConditionalTableStyleType_LastColumn = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.LastColumn);
                bool containsConditionalTableStyleType_oddEvenColumConditionalTypes = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.OddColumnBanding) || style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.EvenColumnBanding);
                bool containsConditionalTableStyleType_oddEvenRowConditionalTypes = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.OddRowBanding) || style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.EvenRowBanding);

                StyleDefinition checkStyle;

                #region CheckCorners

                // A corner applies only when TableLook enables both its row and its column flag
                // and the cell sits at both edges. Example: in a 3×4 table, cell (0,3) checks
                // TopRightCell when ApplyFirstRow and ApplyLastColumn are on.
                if (tableLook.ApplyFirstRow && cellRow == 0 && tableLook.ApplyFirstColumn && cellCol == 0 && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.TopLeftCell, propertyDefinition, out checkStyle))
                {
                    return checkStyle;
                }
                if (tableLook.ApplyFirstRow && cellRow == 0 && tableLook.ApplyLastColumn && cellCol == (totalCols - 1) && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.TopRightCell, propertyDefinition, out checkStyle))
                {
                    return checkStyle;
                }
                if (tableLook.ApplyLastRow && cellRow == (totalRows - 1) && tableLook.ApplyFirstColumn && cellCol == 0 && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.BottomLeftCell, propertyDefinition, out checkStyle))
                {
                    return checkStyle;
                }
                if (tableLook.ApplyLastRow && cellRow == (totalRows - 1) && tableLook.ApplyLastColumn && cellCol == (totalCols - 1) && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.BottomRightCell, propertyDefinition, out checkStyle))
                {
                    return checkStyle;
                }

                #endregion

                #region CheckFirstRowLastRowFirstColumnLastColumn

                // Edge rows are checked before edge columns, so a row sub-style wins for a cell on
                // both edges when no corner sub-style set the property.
                if (tableLook.ApplyFirstRow && cellRow == 0 && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.FirstRow, propertyDefinition, out checkStyle))
                {
                    return checkStyle;
                }
                if (tableLook.ApplyLastRow && cellRow == (totalRows - 1) && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.LastRow, propertyDefinition, out checkStyle))
                {
                    return checkStyle;
                }
                if (tableLook.ApplyFirstColumn && cellCol == 0 && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.FirstColumn, propertyDefinition, out checkStyle))
                {
                    return checkStyle;
                }
                if (tableLook.ApplyLastColumn && cellCol == (totalCols - 1) && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.LastColumn, propertyDefinition, out checkStyle))
                {
                    return checkStyle;
                }

                #endregion

                #region CheckOddEvenColumBandings

                // Column banding is considered only when enabled in TableLook, when an odd or even
                // column sub-style exists, and when ColumnBandSize is positive.
                if (tableLook.ApplyColumnBanding && containsConditionalTableStyleType_oddEvenColumConditionalTypes && style.TableProperties.ColumnBandSize > 0)
                {
                    bool isOddBanding = false;

                    // The helper returns an int. Only 1 selects the odd band, and every other
                    // result selects the even band.
                    if (ConditionalFormatingHelper.IsOddColumnBandingIndex(cellCol, totalCols, style.TableProperties.ColumnBandSize, tableLook, containsConditionalTableStyleType_FirstColumn, containsConditionalTableStyleType_LastColumn) == 1)
                    {
                        isOddBanding = true;
                    }

                    ConditionalTableStyleTypes conditionalType = isOddBanding ? ConditionalTableStyleTypes.OddColumnBanding : ConditionalTableStyleTypes.EvenColumnBanding;

                    if (GetLocalValueInConditionalTableStyle(style, conditionalType, propertyDefinition, out checkStyle))
                    {
                        return checkStyle;
                    }
                }

                #endregion

                #region CheckOddEvenRowBandings

                // Row banding comes last and follows the same three conditions with RowBandSize.
                if (tableLook.ApplyRowBanding && containsConditionalTableStyleType_oddEvenRowConditionalTypes && style.TableProperties.RowBandSize > 0)
                {
                    bool isOddBanding = false;

                    if (ConditionalFormatingHelper.IsOddRowBandingIndex(cellRow, totalRows, style.TableProperties.RowBandSize, tableLook, containsConditionalTableStyleType_FirstRow, containsConditionalTableStyleType_LastRow) == 1)
                    {
                        isOddBanding = true;
                    }

                    ConditionalTableStyleTypes conditionalType1 = isOddBanding ? ConditionalTableStyleTypes.OddRowBanding : ConditionalTableStyleTypes.EvenRowBanding;

                    if (GetLocalValueInConditionalTableStyle(style, conditionalType1, propertyDefinition, out checkStyle))
                    {
                        return checkStyle;
                    }
                }

                #endregion
            }

            return returnValue;
        }

        static bool GetLocalValueInConditionalTableStyle(StyleDefinition style, ConditionalTableStyleTypes conditionalType, IStylePropertyDefinition propertyDefinition, out StyleDefinition returnValue)
        {
            // Cleared first, so callers that get false also get null.
            returnValue = null;

            if (style.ConditionalTableStylesCollection.ContainsKey(conditionalType))
            {
                var conditionalPropertyValue = style.ConditionalTableStylesCollection[conditionalType].GetProperty(propertyDefinition);
                // A value the sub-style inherits does not count. Only a local value selects the
                // sub-style.
                if (conditionalPropertyValue != null && conditionalPropertyValue.ValueSource == RadValueSource.Local)
                {
                    returnValue = style.ConditionalTableStylesCollection[conditionalType];
                    return true;
                }
            }

            return false;
        }

        StyleDefinition GetProperConditionalTableStyleDefinition(IStylePropertyDefinition propertyDefinition, DocumentElement caller)
        {
            StyleDefinition returnValue = null;

            // The caller itself when it is a cell, otherwise the nearest enclosing cell. Elements
            // outside any cell or table give null.
            TableCell cell = caller is TableCell ? (TableCell)caller : caller.GetParentOfType<TableCell>();

            if (cell != null)
            {
                var table = cell.GetParentOfType<Table>();
                if (table != null)
                {
                    // Child indexes are refreshed so the row and column positions read next are
                    // current.
                    table.UpdateChildIndexes();
                    // The column count comes from the cell's own row. A row with fewer cells
                    // therefore has its own last column.
                    returnValue = GetProperConditionalTableStyleDefinition(this, table.TableLook, propertyDefinition, cell.Row.ChildIndex, cell.ChildIndex, table.Rows.Count, cell.Row.Cells.Count);
                }
            }

            return returnValue;
        }

        TableCellBorders GetTableCellBordersFromProperConditionalTableStyleDefinition(IStylePropertyDefinition propertyDefinition, DocumentElement caller)
        {
            // Same cell and table lookup as the non-border variant. Elements outside a table give
            // null.
            TableCell cell = caller is TableCell ? (TableCell)caller : caller.GetParentOfType<TableCell>();

            if (cell != null)
            {
                var table = cell.GetParentOfType<Table>();
                if (table != null)
                {
                    table.UpdateChildIndexes();
                    // The static overload assembles the borders from the cell's position and the
                    // table's TableLook.
                    return GetTableCellBordersFromProperConditionalTableStyleDefinition(this, table.TableLook, propertyDefinition, cell.Row.ChildIndex, cell.ChildIndex, table.Rows.Count, cell.Row.Cells.Count);
                }
            }

            return null;
        }

        /// <summary>
        /// Builds the cell borders side by side. Each stage fills only sides that are still unset,
        /// so earlier stages win per side. The stages run in this order: corners, first row, last
        /// row, first column, last column, column bands, row bands. The method returns as soon as
        /// all four sides are set.
        /// </summary>
        internal static TableCellBorders GetTableCellBordersFromProperConditionalTableStyleDefinition(StyleDefinition style, TableLook tableLook, IStylePropertyDefinition propertyDefinition, int cellRow, int cellCol, int totalRows, int totalCols)
        {
            bool containsConditionalTableStyleType_FirstRow = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.FirstRow);
            bool containsConditionalTableStyleType_LastRow = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.LastRow);
            bool containsConditionalTableStyleType_FirstColumn = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.FirstColumn);
            bool containsConditionalTableStyleType_LastColumn = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.LastColumn);
            bool containsConditionalTableStyleType_oddEvenColumConditionalTypes = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.OddColumnBanding) || style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.EvenColumnBanding);
            bool containsConditionalTableStyleType_oddEvenRowConditionalTypes = style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.OddRowBanding) || style.ConditionalTableStylesCollection.ContainsKey(ConditionalTableStyleTypes.EvenRowBanding);

            // Sides count as unset while their Border style is None, as HasSignificantValue
            // decides.
            TableCellBorders returnValue = new TableCellBorders();

            StyleDefinition checkStyle;

            #region CheckCorners

            // A corner sub-style supplies all four sides. Several corners can apply to one cell:
            // in a 1×1 table with all four flags on, the cell is every corner, and the first
            // corner wins per side.
            if (tableLook.ApplyFirstRow && cellRow == 0 && tableLook.ApplyFirstColumn && cellCol == 0 && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.TopLeftCell, propertyDefinition, out checkStyle))
            {
                returnValue = SetCornerCellBorders(checkStyle.TableCellProperties.Borders, returnValue);
            }
            if (tableLook.ApplyFirstRow && cellRow == 0 && tableLook.ApplyLastColumn && cellCol == (totalCols - 1) && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.TopRightCell, propertyDefinition, out checkStyle))
            {
                returnValue = SetCornerCellBorders(checkStyle.TableCellProperties.Borders, returnValue);
            }
            if (tableLook.ApplyLastRow && cellRow == (totalRows - 1) && tableLook.ApplyFirstColumn && cellCol == 0 && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.BottomLeftCell, propertyDefinition, out checkStyle))
            {
                returnValue = SetCornerCellBorders(checkStyle.TableCellProperties.Borders, returnValue);
            }
            if (tableLook.ApplyLastRow && cellRow == (totalRows - 1) && tableLook.ApplyLastColumn && cellCol == (totalCols - 1) && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.BottomRightCell, propertyDefinition, out checkStyle))
            {
                returnValue = SetCornerCellBorders(checkStyle.TableCellProperties.Borders, returnValue);
            }
            // A cell fully bordered by corners skips every later stage.
            if (AllValuesFilled(returnValue))
            {
                return returnValue;
            }

            #endregion

            #region CheckFirstRowLastRowFirstColumnLastColumn

            // An edge row supplies its outer top and bottom. Left and right use the outer Left and
            // Right at the table edges and InsideVertical between cells. Example: with 4 columns,
            // column 2 gets InsideVertical on both sides, while column 3 gets Right on its right.
            if (tableLook.ApplyFirstRow && cellRow == 0 && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.FirstRow, propertyDefinition, out checkStyle))
            {
                TableCellBorders customizedBorders = checkStyle.TableCellProperties.Borders;
                // SetTop returns a TableCellBorders that replaces returnValue. The next call
                // therefore binds to the updated value.
                returnValue = SetConditionalBorder(returnValue.SetTop, returnValue, customizedBorders.Top, returnValue.Top);
                returnValue = SetConditionalBorder(returnValue.SetBottom, returnValue, customizedBorders.Bottom, returnValue.Bottom);

                // Left and right are copied even when the row style's value there is None, which
                // leaves them unset for the later stages.
                if (!HasSignificantValue(returnValue.Left))
                {
                    if (cellCol == 0)
                    {
                        returnValue = returnValue.SetLeft(customizedBorders.Left);
                    }
                    else
                    {
                        returnValue = returnValue.SetLeft(customizedBorders.InsideVertical);
                    }
                }

                if (!HasSignificantValue(returnValue.Right))
                {
                    if (cellCol == (totalCols - 1))
                    {
                        returnValue = returnValue.SetRight(customizedBorders.Right);
                    }
                    else
                    {
                        returnValue = returnValue.SetRight(customizedBorders.InsideVertical);
                    }
                }
            }
            if (AllValuesFilled(returnValue))
            {
                return returnValue;
            }

            // The last row follows the same rules as the first row. For a one-row table, it fills
            // only the sides the first row left unset.
            if (tableLook.ApplyLastRow && cellRow == (totalRows - 1) && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.LastRow, propertyDefinition, out checkStyle))
            {
                TableCellBorders customizedBorders = checkStyle.TableCellProperties.Borders;
                returnValue = SetConditionalBorder(returnValue.SetTop, returnValue, customizedBorders.Top, returnValue.Top);
                returnValue = SetConditionalBorder(returnValue.SetBottom, returnValue, customizedBorders.Bottom, returnValue.Bottom);

                if (!HasSignificantValue(returnValue.Left))
                {
                    if (cellCol == 0)
                    {
                        returnValue = returnValue.SetLeft(customizedBorders.Left);
                    }
                    else
                    {
                        returnValue = returnValue.SetLeft(customizedBorders.InsideVertical);
                    }
                }

                if (!HasSignificantValue(returnValue.Right))
                {
                    if (cellCol == (totalCols - 1))
                    {
                        returnValue = returnValue.SetRight(customizedBorders.Right);
                    }
                    else
                    {
                        returnValue = returnValue.SetRight(customizedBorders.InsideVertical);
                    }
                }
            }
            if (AllValuesFilled(returnValue))
            {
                return returnValue;
            }

            // An edge column supplies its outer left and right. Top and bottom use the outer Top
            // and Bottom at the first and last rows and InsideHorizontal elsewhere.
            if (tableLook.ApplyFirstColumn && cellCol == 0 && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.FirstColumn, propertyDefinition, out checkStyle))
            {
                TableCellBorders customizedBorders = checkStyle.TableCellProperties.Borders;
                returnValue = SetConditionalBorder(returnValue.SetLeft, returnValue, customizedBorders.Left, returnValue.Left);
                returnValue = SetConditionalBorder(returnValue.SetRight, returnValue, customizedBorders.Right, returnValue.Right);

                if (!HasSignificantValue(returnValue.Top))
                {
                    if (cellRow == 0)
                    {
                        returnValue = returnValue.SetTop(customizedBorders.Top);
                    }
                    else
                    {
                        returnValue = returnValue.SetTop(customizedBorders.InsideHorizontal);
                    }
                }

                if (!HasSignificantValue(returnValue.Bottom))
                {
                    if (cellRow == (totalRows - 1))
                    {
                        returnValue = returnValue.SetBottom(customizedBorders.Bottom);
                    }
                    else
                    {
                        returnValue = returnValue.SetBottom(customizedBorders.InsideHorizontal);
                    }
                }
            }
            if (AllValuesFilled(returnValue))
            {
                return returnValue;
            }

            // The last column mirrors the first-column stage. In a one-column table, both stages
            // can apply to the same cell.
            if (tableLook.ApplyLastColumn && cellCol == (totalCols - 1) && GetLocalValueInConditionalTableStyle(style, ConditionalTableStyleTypes.LastColumn, propertyDefinition, out checkStyle))
            {
                TableCellBorders customizedBorders = checkStyle.TableCellProperties.Borders;
                returnValue = SetConditionalBorder(returnValue.SetLeft, returnValue, customizedBorders.Left, returnValue.Left);
                returnValue = SetConditionalBorder(returnValue.SetRight, returnValue, customizedBorders.Right, returnValue.Right);

                if (!HasSignificantValue(returnValue.Top))
                {
                    if (cellRow == 0)
                    {
                        returnValue = returnValue.SetTop(customizedBorders.Top);
                    }
                    else
                    {
                        returnValue = returnValue.SetTop(customizedBorders.InsideHorizontal);
                    }
                }

                if (!HasSignificantValue(returnValue.Bottom))
                {
                    if (cellRow == (totalRows - 1))
                    {
                        returnValue = returnValue.SetBottom(customizedBorders.Bottom);
                    }
                    else
                    {
                        returnValue = returnValue.SetBottom(customizedBorders.InsideHorizontal);
                    }
                }
            }
            if (AllValuesFilled(returnValue))
            {
                return returnValue;
            }
            #endregion

            #region CheckOddEvenColumBandings

            // Column bands take top and bottom by row position. Left and right depend on whether
            // the cell sits at the outer edge of its band, as the helpers decide for odd or even
            // bands.
            if (tableLook.ApplyColumnBanding && containsConditionalTableStyleType_oddEvenColumConditionalTypes && style.TableProperties.ColumnBandSize > 0)
            {
                bool isOddBanding = false;

                if (ConditionalFormatingHelper.IsOddColumnBandingIndex(cellCol, totalCols, style.TableProperties.ColumnBandSize, tableLook, containsConditionalTableStyleType_FirstColumn, containsConditionalTableStyleType_LastColumn) == 1)
                {
                    isOddBanding = true;
                }

                ConditionalTableStyleTypes conditionalType = isOddBanding ? ConditionalTableStyleTypes.OddColumnBanding : ConditionalTableStyleTypes.EvenColumnBanding;

                if (GetLocalValueInConditionalTableStyle(style, conditionalType, propertyDefinition, out checkStyle))
                {
                    TableCellBorders customizedBorders = checkStyle.TableCellProperties.Borders;

                    if (!HasSignificantValue(returnValue.Top))
                    {
                        if (cellRow == 0)
                        {
                            returnValue = returnValue.SetTop(customizedBorders.Top);
                        }
                        else
                        {
                            returnValue = returnValue.SetTop(customizedBorders.InsideHorizontal);
                        }
                    }

                    if (!HasSignificantValue(returnValue.Bottom))
                    {
                        if (cellRow == (totalRows - 1))
                        {
                            returnValue = returnValue.SetBottom(customizedBorders.Bottom);
                        }
                        else
                        {
                            returnValue = returnValue.SetBottom(customizedBorders.InsideHorizontal);
                        }
                    }

                    // For odd bands, the odd-band helpers decide whether the cell is the band's
                    // leftmost or rightmost column. Outer sides use Left or Right, and inner ones
                    // use InsideVertical.
                    if (isOddBanding)
                    {
                        bool isOddBandingLeftOuter = ConditionalFormatingHelper.IsOddLeftTopOuterIndex(cellCol, totalCols, style.TableProperties.ColumnBandSize, containsConditionalTableStyleType_FirstColumn, containsConditionalTableStyleType_LastColumn);
                        bool isOddBandingRightOuter = ConditionalFormatingHelper.IsOddRightBottomOuterIndex(cellCol, totalCols, style.TableProperties.ColumnBandSize, containsConditionalTableStyleType_FirstColumn, containsConditionalTableStyleType_LastColumn);
                        if (!HasSignificantValue(returnValue.Left))
                        {
                            if (isOddBandingLeftOuter)
                            {
                                returnValue = returnValue.SetLeft(customizedBorders.Left);
                            }
                            else
                            {
                                returnValue = returnValue.SetLeft(customizedBorders.InsideVertical);
                            }
                        }
                        if (!HasSignificantValue(returnValue.Right))
                        {
                            if (isOddBandingRightOuter)
                            {
                                returnValue = returnValue.SetRight(customizedBorders.Right);
                            }
                            else
                            {
                                returnValue = returnValue.SetRight(customizedBorders.InsideVertical);
                            }
                        }
                    }
                    else
                    {
                        // Even bands use the even-band helpers, with the same outer-versus-inside
                        // choice.
                        bool isEvenBandingLeftOuter = ConditionalFormatingHelper.IsEvenLeftTopOuterIndex(cellCol, totalCols, style.TableProperties.ColumnBandSize, containsConditionalTableStyleType_FirstColumn, containsConditionalTableStyleType_LastColumn);
                        bool isEvenBandingRightOuter = ConditionalFormatingHelper.IsEvenRightBottomOuterIndex(cellCol, totalCols, style.TableProperties.ColumnBandSize, containsConditionalTableStyleType_FirstColumn, containsConditionalTableStyleType_LastColumn);

                        if (!HasSignificantValue(returnValue.Left))
                        {
                            if (isEvenBandingLeftOuter)
                            {
                                returnValue = returnValue.SetLeft(customizedBorders.Left);
                            }
                            else
                            {
                                returnValue = returnValue.SetLeft(customizedBorders.InsideVertical);
                            }
                        }
                        if (!HasSignificantValue(returnValue.Right))
                        {
                            if (isEvenBandingRightOuter)
                            {
                                returnValue = returnValue.SetRight(customizedBorders.Right);
                            }
                            else
                            {
                                returnValue = returnValue.SetRight(customizedBorders.InsideVertical);
                            }
                        }
                    }
                }
            }
            if (AllValuesFilled(returnValue))
            {
                return returnValue;
            }

            #endregion

            #region CheckOddEvenRowBandings

            // Row bands mirror column bands. Left and right come from the column position, and top
            // and bottom from the cell's position within its row band.
            if (tableLook.ApplyRowBanding && containsConditionalTableStyleType_oddEvenRowConditionalTypes && style.TableProperties.RowBandSize > 0)
            {
                bool isOddBanding = false;

                if (ConditionalFormatingHelper.IsOddRowBandingIndex(cellRow, totalRows, style.TableProperties.RowBandSize, tableLook, containsConditionalTableStyleType_FirstRow, containsConditionalTableStyleType_LastRow) == 1)
                {
                    isOddBanding = true;
                }

                ConditionalTableStyleTypes conditionalType = isOddBanding ? ConditionalTableStyleTypes.OddRowBanding : ConditionalTableStyleTypes.EvenRowBanding;

                if (GetLocalValueInConditionalTableStyle(style, conditionalType, propertyDefinition, out checkStyle))
                {
                    TableCellBorders customizedBorders = checkStyle.TableCellProperties.Borders;

                    if (!HasSignificantValue(returnValue.Left))
                    {
                        if(cellCol == 0 )
                        {
                            returnValue = returnValue.SetLeft(customizedBorders.Left);
                        }
                        else
                        {
                            returnValue = returnValue.SetLeft(customizedBorders.InsideVertical);
                        }
                    }

                    if (!HasSignificantValue(returnValue.Right))
                    {
                        if (cellCol == (totalCols - 1))
                        {
                            returnValue = returnValue.SetRight(customizedBorders.Right);
                        }
                        else
                        {
                            returnValue = returnValue.SetRight(customizedBorders.InsideVertical);
                        }
                    }

                    // For rows, the helpers' "left/top" result marks the band's top row and the
                    // "right/bottom" result marks its bottom row.
                    if (isOddBanding)
                    {
                        bool isOddBandingLeftOuter = ConditionalFormatingHelper.IsOddLeftTopOuterIndex(cellRow, totalRows, style.TableProperties.RowBandSize, containsConditionalTableStyleType_FirstRow, containsConditionalTableStyleType_LastRow);
                        bool isOddBandingRightOuter = ConditionalFormatingHelper.IsOddRightBottomOuterIndex(cellRow, totalRows, style.TableProperties.RowBandSize, containsConditionalTableStyleType_FirstRow, containsConditionalTableStyleType_LastRow);
                        if (!HasSignificantValue(returnValue.Top))
                        {
                            if (isOddBandingLeftOuter)
                            {
                                returnValue = returnValue.SetTop(customizedBorders.Top);
                            }
                            else
                            {
                                returnValue = returnValue.SetTop(customizedBorders.InsideHorizontal);
                            }
                        }
                        if (!HasSignificantValue(returnValue.Bottom))
                        {
                            if (isOddBandingRightOuter)
                            {
                                returnValue = returnValue.SetBottom(customizedBorders.Bottom);
                            }
                            else
                            {
                                returnValue = returnValue.SetBottom(customizedBorders.InsideHorizontal);
                            }
                        }
                    }
                    else
                    {
                        bool isEvenBandingLeftOuter = ConditionalFormatingHelper.IsEvenLeftTopOuterIndex(cellRow, totalRows, style.TableProperties.RowBandSize, containsConditionalTableStyleType_FirstRow, containsConditionalTableStyleType_LastRow);
                        bool isEvenBandingRightOuter = ConditionalFormatingHelper.IsEvenRightBottomOuterIndex(cellRow, totalRows, style.TableProperties.RowBandSize, containsConditionalTableStyleType_FirstRow, containsConditionalTableStyleType_LastRow);

                        if (!HasSignificantValue(returnValue.Top))
                        {
                            if (isEvenBandingLeftOuter)
                            {
                                returnValue = returnValue.SetTop(customizedBorders.Top);
                            }
                            else
                            {
                                returnValue = returnValue.SetTop(customizedBorders.InsideHorizontal);
                            }
                        }
                        if (!HasSignificantValue(returnValue.Bottom))
                        {
                            if (isEvenBandingRightOuter)
                            {
                                returnValue = returnValue.SetBottom(customizedBorders.Bottom);
                            }
                            else
                            {
                                returnValue = returnValue.SetBottom(customizedBorders.InsideHorizontal);
                            }
                        }
                    }
                }
            }

            // A partial result is returned when at least one side is set. With no side set, null
            // is returned, and GetPropertyValue passes that null on.
            if (HasSignificantValue(returnValue.Left) || HasSignificantValue(returnValue.Top) || HasSignificantValue(returnValue.Right) || HasSignificantValue(returnValue.Bottom))
            {
                return returnValue;
            }

            #endregion

            return null;
        }

        static TableCellBorders SetCornerCellBorders(TableCellBorders styleBorders, TableCellBorders cellBorders)
        {
            // Each side is filled only if it is still unset and the corner style's side is set.
            cellBorders = SetConditionalBorder(cellBorders.SetTop, cellBorders, styleBorders.Top, cellBorders.Top);
            cellBorders = SetConditionalBorder(cellBorders.SetBottom, cellBorders, styleBorders.Bottom, cellBorders.Bottom);

            cellBorders = SetConditionalBorder(cellBorders.SetLeft, cellBorders, styleBorders.Left, cellBorders.Left);
            cellBorders = SetConditionalBorder(cellBorders.SetRight, cellBorders, styleBorders.Right, cellBorders.Right);
            return cellBorders;
        }

        static TableCellBorders SetConditionalBorder(Func<Border,TableCellBorders> func, TableCellBorders cellBorders, Border styleBorder, Border cellBorder )
        {
            // Writes only when the cell side is unset and the style side is set. Example: a cell
            // Top of None with a style Top of Single takes Single, while a cell Top that already
            // has a style is kept.
            if (!HasSignificantValue(cellBorder) && HasSignificantValue(styleBorder))
            {
                cellBorders = func(styleBorder);
            }
            return cellBorders;
        }

        static bool AllValuesFilled(TableCellBorders cellBorders)
        {
            // True only when all four sides are set. This is the early-exit test between stages.
            if (HasSignificantValue(cellBorders.Left) && HasSignificantValue(cellBorders.Top) && HasSignificantValue(cellBorders.Right) && HasSignificantValue(cellBorders.Bottom))
            {
                return true;
            }
            return false;
        }

        static bool HasSignificantValue(Border border)
        {
            // Only BorderStyle.None counts as empty. Every other style counts as set, whatever its
            // thickness or color.
            if (border.Style != BorderStyle.None)
            {
                return true;
            }
            return false;
        }

        internal void InvalidateLocalPropertiesInConditionalTableStyles()
        {
            // Acts only for a top-level table style, one without an owner, that has sub-styles.
            if (this.Type == StyleType.Table)
            {
                if (this.OwnerStyle == null)
                {
                    if (this.ConditionalTableStylesCollection.Count > 0)
                    {
                        // For each sub-style, the locally set span, paragraph, row and cell values
                        // are re-announced on this table style with an old value of null, so
                        // elements referencing the table style re-read them. Sub-styles'
                        // table-level properties are not re-announced.
                        foreach (var value in this.ConditionalTableStylesCollection)
                        {
                            this.InvalidateLocalProperty(value.SpanProperties);
                            this.InvalidateLocalProperty(value.ParagraphProperties);
                            this.InvalidateLocalProperty(value.TableRowProperties);
                            this.InvalidateLocalProperty(value.TableCellProperties);
                        }
                    }
                }
            }
        }

        internal void InvalidateLocalPropertiesInTableStyle()
        {
            if (this.Type == StyleType.Table)
            {
                if (this.OwnerStyle == null)
                {
                    // Used when no sub-style remains: the table style's own local values in all
                    // five containers are re-announced instead. Reading the containers here
                    // creates any that are missing.
                    if (this.ConditionalTableStylesCollection.Count == 0)
                    {
                        this.InvalidateLocalProperty(this.SpanProperties);
                        this.InvalidateLocalProperty(this.ParagraphProperties);
                        this.InvalidateLocalProperty(this.TableProperties);
                        this.InvalidateLocalProperty(this.TableRowProperties);
                        this.InvalidateLocalProperty(this.TableCellProperties);
                    }
                }
            }
        }


        internal void InvalidateLocalProperty(DocumentElementPropertiesBase properties)
        {
            // Empty containers are skipped. In the others, each locally set property is announced
            // as a change from null to its current value, and inherited properties are ignored.
            if (!properties.IsEmpty)
            {
                var stylesList = properties.StyleProperties;
                foreach (var prop in stylesList)
                {
                    if (prop.ValueSource == RadValueSource.Local)
                    {
                        this.OnPropertyValueChanged(prop.PropertyDefinition, null, prop.GetValueAsObject(null));
                    }
                }
            }
        }

        internal void EnsureElementReferenced(IElementWithStyle documentElement)
        {
            // Adding an element twice has no effect. The set drives both the notifications and the
            // ShouldSerialize count.
            this.referencedElements.Add(documentElement);
        }

        internal void RemoveReferencedElement(IElementWithStyle documentElement)
        {
            // Removing an element that isn't registered does nothing.
            this.referencedElements.Remove(documentElement);
        }

        internal void OnStyleRemovedFromDocument()
        {
            // First this style detaches from its parent's referenced set.
            if (this.BasedOn != null)
            {
                this.BasedOn.RemoveReferencedElement(this);
            }

            // The link is detached on both sides: this wrapper leaves the partner's set, and the
            // partner's wrapper leaves this set.
            if (this.LinkedStyle != null)
            {
                this.LinkedStyle.RemoveReferencedElement(this.LinkedStyleWrapper);
                this.RemoveReferencedElement(this.LinkedStyle.LinkedStyleWrapper);
            }

            // Iterates a snapshot, so the loop is not affected if a referrer's handler changes the
            // set. A child style's handler, for example, sets its own BasedOn to null.
            foreach (IElementWithStyle documentElement in this.referencedElements.ToList())
            {
                documentElement.OnStyleRemovedFromDocument();

                if (this.Document != null)
                {
                    // Each former referrer is handed to the document's style repository as waiting
                    // for a style, but only when this style belongs to a document.
                    this.Document.StyleRepository.RegisterElementWaitingForStyle(documentElement);
                }
            }

            // The set ends empty whatever the handlers did.
            this.referencedElements.Clear();
        }

        void OnLinkedStyleChanging()
        {
            // A character style notifies the properties of its paragraph container, and a
            // paragraph style those of its span container. That is the container matching the
            // partner's kind. Reading the container creates it if needed, and other style types do
            // nothing.
            if (this.Type == StyleType.Character)
            {
                foreach (var prop in this.ParagraphProperties.StyleProperties)
                {
                    prop.LinkedStyleChangingCallback();
                }
            }
            else if (this.Type == StyleType.Paragraph)
            {
                foreach (var prop in this.SpanProperties.StyleProperties)
                {
                    prop.LinkedStyleChangingCallback();
                }
            }
        }

        void OnLinkedStyleChanged()
        {
            // The after-change counterpart, run once the link fields are updated, with the same
            // choice of container by type.
            if (this.Type == StyleType.Character)
            {
                foreach (var prop in this.ParagraphProperties.StyleProperties)
                {
                    prop.LinkedStyleChangedCallback();
                }
            }
            else if (this.Type == StyleType.Paragraph)
            {
                foreach (var prop in this.SpanProperties.StyleProperties)
                {
                    prop.LinkedStyleChangedCallback();
                }
            }
        }

        void BasedOn_StylePropertyChanged(object sender, StylePropertyChangeEventArgs args)
        {
            // Only inherited properties react. Example: the parent changes its font size while
            // this style sets its own, so nothing happens here.
            var localPropValue = this.GetLocalPropertyValue(args.PropertyDefinition);
            if (localPropValue == null)
            {
                StylePropertyBase prop = this.GetProperty(args.PropertyDefinition);
                // The old value is passed so the property can report its own change from that
                // value.
                prop.ParentStylePropertyChangedCallback(args.PropertyDefinition, args.OldValue);
            }
        }

        void CallParentStylePropertiesChanged(List<StylePropertyChangeEventArgs> changedProperties)
        {
            foreach (StylePropertyChangeEventArgs arg in changedProperties)
            {
                // Called by the BasedOn setter with the differences computed before the parent was
                // replaced.
                StylePropertyBase prop = this.GetProperty(arg.PropertyDefinition);
                prop.ParentStylePropertyChangedCallback(arg.PropertyDefinition, arg.OldValue);
            }
        }

        string GetPropertiesAsString(DocumentElementPropertiesBase properties)
        {
            StringBuilder sb = new StringBuilder();
            IEnumerable<StylePropertyBase> stylesList = properties.StyleProperties;

            // Only properties whose value source is Local are listed.
            foreach (StylePropertyBase prop in stylesList)
            {
                if (prop.ValueSource != RadValueSource.Local)
                {
                    continue;
                }

                StringBuilder propName = new StringBuilder();

                string name = prop.PropertyDefinition.PropertyName;
                // A space is inserted before every character equal to its upper-case form, digits
                // and the first letter included. "FontSize" becomes " Font Size", and "Style1"
                // becomes " Style 1".
                for (int i = 0; i < name.Length; i++)
                {
                    char c = name[i];
                    string s = new string(c, 1);
                    if (s == s.ToUpper())
                    {
                        propName.Append(" ");
                    }

                    propName.Append(c);
                }

                string propertyName = propName.ToString();

                object value = null;

                // When the value source is Local but this style holds no value, the linked
                // partner's local value is shown instead.
                if (prop.HasLocalValue())
                {
                    value = prop.GetValueAsObject(null);
                }
                else
                {
                    var propFromLinkedStyle = this.LinkedStyle.GetProperty(prop.PropertyDefinition);
                    if (propFromLinkedStyle != null && propFromLinkedStyle.HasLocalValue())
                    {
                        value = propFromLinkedStyle.GetValueAsObject(null);
                    }
                }

                if (value != null)
                {
                    double val;
                    // Font size is converted with Unit.DipToPoint and rounded to one decimal
                    // place. Example: 10.6666 becomes 10.7.
                    if (prop.PropertyDefinition.PropertyName == "FontSize")
                    {
                        if (double.TryParse(value.ToString(), out val))
                        {
                            value = Math.Round(Unit.DipToPoint(val), 1);
                        }
                    }

                    // Each line is the indent, the spaced name, a colon and the value, ended with
                    // "\n".
                    sb.AppendFormat("{0}{1}: {2}\n", StringIndent, propertyName, value);
                }
            }

            return sb.ToString();
        }

        /// <exclude />
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string Description
        {
            // Same text as ToString.
            get { return this.ToString(); }
        }

        ///<exclude/>
        public override string ToString()
        {
            StringBuilder sb = new StringBuilder();

            // Sections appear in this order: font, paragraph, table cell, table row, table. Each
            // is added only when its container is non-empty, under a localized heading. Reading
            // the containers here creates any that are missing.
            if (!this.SpanProperties.IsEmpty)
            {
                sb.AppendLine(LocalizationManager.GetString("Documents_StyleDefinition_Font"));
                sb.Append(this.GetPropertiesAsString(this.SpanProperties));
            }

            if (!this.ParagraphProperties.IsEmpty)
            {
                sb.AppendLine(LocalizationManager.GetString("Documents_StyleDefinition_Paragraph"));
                sb.Append(this.GetPropertiesAsString(this.ParagraphProperties));
            }

            if (!this.TableCellProperties.IsEmpty)
            {
                sb.AppendLine(LocalizationManager.GetString("Documents_StyleDefinition_TableCell"));
                sb.Append(this.GetPropertiesAsString(this.TableCellProperties));
            }

            if (!this.TableRowProperties.IsEmpty)
            {
                sb.AppendLine(LocalizationManager.GetString("Documents_StyleDefinition_TableRow"));
                sb.Append(this.GetPropertiesAsString(this.TableRowProperties));
            }

            if (!this.TableProperties.IsEmpty)
            {
                sb.AppendLine(LocalizationManager.GetString("Documents_StyleDefinition_Table"));
                sb.Append(this.GetPropertiesAsString(this.TableProperties));
            }

            // The style section always lists the type. The linked, based-on and next style names
            // follow only when they are non-empty.
            sb.AppendLine(LocalizationManager.GetString("Documents_StyleDefinition_Style"));
            sb.AppendFormat(
                "{0}{1} {2}\n",
                StringIndent,
                LocalizationManager.GetString("Documents_StyleDefinition_Type"),
                this.Type);

            if (!string.IsNullOrEmpty(this.LinkedStyleName))
            {
                sb.AppendFormat(
                    "{0}{1} {2}\n",
                    StringIndent,
                    LocalizationManager.GetString("Documents_StyleDefinition_LinkedTo"),
                    this.LinkedStyleName);
            }

            if (!string.IsNullOrEmpty(this.BasedOnName))
            {
                sb.AppendFormat(
                    "{0}{1} {2}\n",
                    StringIndent,
                    LocalizationManager.GetString("Documents_StyleDefinition_BasedOn"),
                    this.BasedOnName);
            }

            if (!string.IsNullOrEmpty(this.NextStyleName))
            {
                sb.AppendFormat(
                    "{0}{1} {2}\n",
                    StringIndent,
                    LocalizationManager.GetString("Documents_StyleDefinition_NextStyle"),
                    this.NextStyleName);
            }

            return sb.ToString();
        }

        /// <summary>
        /// Called when the <paramref name="propertyDefinition"/> value is about to change.
        /// </summary>
        /// <param name="propertyDefinition">The property definition for which the value is changed.</param>
        /// <param name="oldValue">The existing <paramref name="propertyDefinition"/> value.</param>
        /// <param name="newValue">The new <paramref name="propertyDefinition"/> value.</param>
        protected virtual void OnStylePropertyChanging(IStylePropertyDefinition propertyDefinition, object oldValue, object newValue)
        {
            // Referencing elements hear about the change before event subscribers do.
            this.RiseStylePropertyChanging(this, propertyDefinition, oldValue, newValue);
        }

        /// <summary>
        /// Called when the <paramref name="propertyDefinition"/> value has been changed.
        /// </summary>
        /// <param name="propertyDefinition">The property definition for which the value is changed.</param>
        /// <param name="oldValue">The existing <paramref name="propertyDefinition"/> value.</param>
        /// <param name="newValue">The new <paramref name="propertyDefinition"/> value.</param>
        protected virtual void OnStylePropertyChanged(IStylePropertyDefinition propertyDefinition, object oldValue, object newValue)
        {
            // Elements and subscribers are notified first. A character style then forwards the
            // change to the same property on its linked paragraph style, passing the old value.
            this.RiseStylePropertyChanged(this, propertyDefinition, oldValue, newValue);
            if (this.Type == StyleType.Character && this.LinkedStyle != null)
            {
                var linkedProperty = this.LinkedStyle.GetProperty(propertyDefinition);
                linkedProperty.LinkedStylePropertyValueChangedCallback(propertyDefinition, oldValue);
            }

            // When a table style with odd or even banding sub-styles changes its band size,
            // banding can move to other cells. All conditional values are re-announced. Example: a
            // ColumnBandSize going from 1 to 2 changes which columns count as odd.
            if ((propertyDefinition == Table.ColumnBandSizeProperty &&
                (this.ConditionalTableStylesCollection.Keys.Contains(ConditionalTableStyleTypes.OddColumnBanding) || this.ConditionalTableStylesCollection.Keys.Contains(ConditionalTableStyleTypes.EvenColumnBanding)))
                || (propertyDefinition == Table.RowBandSizeProperty &&
                (this.ConditionalTableStylesCollection.Keys.Contains(ConditionalTableStyleTypes.OddRowBanding) || this.ConditionalTableStylesCollection.Keys.Contains(ConditionalTableStyleTypes.EvenRowBanding))))
            {
                this.InvalidateLocalPropertiesInConditionalTableStyles();    
            }
        }

        void RiseStylePropertyChanging(StyleDefinition sender, IStylePropertyDefinition propertyDefinition, object oldValue, object newValue)
        {
            // One arguments object is shared by every receiver, and the sender is the style passed
            // in.
            StylePropertyChangeEventArgs args = new StylePropertyChangeEventArgs(propertyDefinition, oldValue, newValue);

            // Enumerates the live set directly.
            foreach (IElementWithStyle element in this.ReferencedElements)
            {
                element.StylePropertyChanging(sender, args);
            }

            if (this.StylePropertyChanging != null)
            {
                this.StylePropertyChanging(sender, args);
            }
        }

        void RiseStylePropertyChanged(StyleDefinition sender, IStylePropertyDefinition propertyDefinition, object oldValue, object newValue)
        {
            // Same order as the changing notification: referencing elements first, then the event.
            StylePropertyChangeEventArgs args = new StylePropertyChangeEventArgs(propertyDefinition, oldValue, newValue);

            foreach (IElementWithStyle element in this.ReferencedElements)
            {
                element.StylePropertyChanged(sender, args);
            }

            if (this.StylePropertyChanged != null)
            {
                this.StylePropertyChanged(sender, args);
            }
        }

        internal void OnPropertyValueChanged(IStylePropertyDefinition propertyDefinition, object oldValue, object newValue)
        {
            // Raises the changing and changed notifications back to back with the same values.
            // InvalidateLocalProperty uses it to re-announce values that already exist.
            this.OnStylePropertyChanging(propertyDefinition, oldValue, newValue);
            this.OnStylePropertyChanged(propertyDefinition, oldValue, newValue);
        }

        /// <summary>
        /// Called when the <see cref="Name"/> property value has been changed.
        /// </summary>
        /// <param name="args">The instance containing the event data.</param>
        protected virtual void OnNameChanged(NameChangingEventArgs args)
        {
            // Referencing elements resync their stored names before the event fires. Example: when
            // partner A is renamed, B's wrapper in A's set updates B's linked name to A's new
            // name.
            foreach (IElementWithStyle element in this.ReferencedElements)
            {
                element.StyleNameChanged();
            }

            if (this.NameChanged != null)
            {
                this.NameChanged(this, args);
            }
        }

        /// <summary>
        /// Called when the <see cref="DisplayName"/> property value has been changed.
        /// </summary>
        /// <param name="args">The instance containing the event data.</param>
        protected virtual void OnDisplayNameChanged(NameChangingEventArgs args)
        {
            // Unlike a rename, a display-name change reaches only event subscribers, not the
            // referencing elements.
            if (this.DisplayNameChanged != null)
            {
                this.DisplayNameChanged(this, args);
            }
        }

        /// <summary>
        /// Called when <see cref="IsPrimary"/> property value has been changed.
        /// </summary>
        protected virtual void OnIsPrimaryChanged()
        {
            // Raised by the IsPrimary setter before PropertyChanged.
            if (this.IsPrimaryChanged != null)
            {
                this.IsPrimaryChanged(this, EventArgs.Empty);
            }
        }

        void IElementWithStyle.OnStyleRemovedFromDocument()
        {
            // When the parent leaves the document, this style drops the parent object. The BasedOn
            // setter keeps basedOnName on null, so the name survives for a later resolution.
            this.BasedOn = null;
        }

        void ConditionalTableStylesCollection_CollectionChanged(object sender, NotifyCollectionChangedEventArgs e)
        {
            // Only top-level table styles react. While sub-styles remain, their values are
            // re-announced. Once the last one is removed, the style's own local values are
            // announced instead.
            if (this.Type == StyleType.Table)
            {
                if (this.OwnerStyle == null)
                {
                    if (this.ConditionalTableStylesCollection.Count > 0)
                    {
                        this.InvalidateLocalPropertiesInConditionalTableStyles();
                    }
                    else
                    {
                        this.InvalidateLocalPropertiesInTableStyle();
                    }
                }
            }
        }

        private void OnPropertyChanged(string propertyName)
        {
            // Raised only when a handler is attached. Every public setter calls it after its own
            // state and events are updated.
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new System.ComponentModel.PropertyChangedEventArgs(propertyName));
            }
        }
    }
}
