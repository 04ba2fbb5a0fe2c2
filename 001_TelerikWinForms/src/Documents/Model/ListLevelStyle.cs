/*
 * Holds one level of a list style: its numbering format, its LevelText pattern, its starting
 * index, its indents, and the character formatting of the list marker. Each public setter raises a
 * change only when the value really differs. OnPropertyValueChanged then notifies internal
 * subscribers with the old and new values, and also raises INotifyPropertyChanged. Font and color
 * properties forward to a lazily created SpanProperties bound to a private Span. Edits to that
 * formatting are reported as a single "SpanProperties" change. Equals and GetHashCode compare
 * styles by value, not by reference.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Telerik.WinForms.Documents.Commands;
using Telerik.WinForms.Documents.Lists;
using Telerik.WinForms.Documents.Model;
using Telerik.WinForms.Documents.Model.Styles;
using Telerik.WinForms.Documents.Utils;
using Telerik.WinControls.RichTextEditor.UI;

namespace Telerik.WinForms.Documents.Model
{
    public class ListLevelStyle : INotifyPropertyChanged
    {
        private ListNumberingFormat numberingFormat;
        [XamlSerializable]
        public ListNumberingFormat NumberingFormat
        {
            get
            {
                return this.numberingFormat;
            }
            set
            {
                // Checking for equality first keeps repeated assignments of the same value from
                // raising events.
                if (this.numberingFormat != value)
                {
                    object oldValue = this.numberingFormat;
                    this.numberingFormat = value;
                    this.OnPropertyValueChanged("NumberingFormat", oldValue, this.numberingFormat);
                }
            }
        }

        private string levelText;
        [XamlSerializable]
        public string LevelText
        {
            get
            {
                return this.levelText;
            }
            set
            {
                if (this.levelText != value)
                {
                    object oldValue = this.levelText;
                    this.levelText = value;
                    this.OnPropertyValueChanged("LevelText", oldValue, this.levelText);
                }
            }
        }

        /// <summary>
        /// Defaults to 1 and is set without any change notification, unlike StartingIndex.
        /// </summary>
        private int startingIndexInternal = 1;
        internal int StartingIndexInternal
        {
            get
            {
                return this.startingIndexInternal;
            }
            set
            {
                this.startingIndexInternal = value;
            }
        }

        private int startingIndex;
        [XamlSerializable]
        public int StartingIndex
        {
            get
            {
                return this.startingIndex;
            }
            set
            {
                if (this.startingIndex != value)
                {
                    object oldValue = this.startingIndex;
                    this.startingIndex = value;
                    this.OnPropertyValueChanged("StartingIndex", oldValue, this.startingIndex);
                }
            }
        }

        private string styleName;
        [XamlSerializable]
        public string StyleName
        {
            get
            {
                return this.styleName;
            }
            set
            {
                if (this.styleName != value)
                {
                    object oldValue = this.styleName;
                    this.styleName = value;
                    this.OnPropertyValueChanged("StyleName", oldValue, this.styleName);
                }
            }
        }

        /// <summary>
        /// Reading or writing this property creates SpanProperties on first use, so even a read
        /// allocates the backing Span.
        /// </summary>
        public FontFamily FontFamily
        {
            get
            {
                return this.SpanProperties.FontFamily;
            }
            set
            {
                this.SpanProperties.FontFamily = value;
            }
        }

        public FontWeight FontWeight
        {
            get
            {
                return this.SpanProperties.FontWeight;
            }
            set
            {
                this.SpanProperties.FontWeight = value;
            }
        }

        public Color ForeColor
        {
            get
            {
                return this.SpanProperties.ForeColor;
            }
            set
            {
                this.SpanProperties.ForeColor = value;
            }
        }

        private double indent;
        [XamlSerializable]
        public double Indent
        {
            get
            {
                return this.indent;
            }
            set
            {
                if (this.indent != value)
                {
                    object oldValue = this.indent;
                    this.indent = value;
                    this.OnPropertyValueChanged("Indent", oldValue, this.indent);
                }
            }
        }

        private double hangingIndent;
        [XamlSerializable]
        public double HangingIndent
        {
            get
            {
                return this.hangingIndent;
            }
            set
            {
                if (this.hangingIndent != value)
                {
                    object oldValue = this.hangingIndent;
                    this.hangingIndent = value;
                    this.OnPropertyValueChanged("HangingIndent", oldValue, this.hangingIndent);
                }
            }
        }

        /// <summary>
        /// A Span created on first use, used only as the owner of SpanProperties. Its change event
        /// is routed to StylePropertyChanged.
        /// </summary>
        private Span spanPropertiesOwner;
        private Span SpanPropertiesOwner
        {
            get
            {
                if (this.spanPropertiesOwner == null)
                {
                    this.spanPropertiesOwner = new Span();
                    this.spanPropertiesOwner.PropertyValueChanged += this.StylePropertyChanged;
                }
                return this.spanPropertiesOwner;
            }
        }

        private SpanProperties spanProperties;
        public SpanProperties SpanProperties
        {
            get
            {
                if (this.spanProperties == null)
                {
                    // Assigns through the setter so the new instance is bound to the owner Span.
                    this.SpanProperties = new SpanProperties(this.SpanPropertiesOwner);
                }

                return spanProperties;
            }
            set
            {
                this.spanProperties = value;

                // A SpanProperties instance that already has an owner keeps it; only an unowned
                // one is bound to this style's Span.
                if (this.spanProperties.OwnerDocumentElement == null)
                {
                    this.spanProperties.SetDocumentElementOwner(this.SpanPropertiesOwner);
                }
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [XamlCompositePropertySerializable]
        public SpanProperties SpanStyle
        {
            get
            {
                // For serialization, null stands for "no marker formatting", so an empty or
                // never-created set is left out of the output.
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

        public ListLevelStyle()
        {
            // Gives a new level a default hanging indent of 24; the other numeric values start at
            // zero.
            this.HangingIndent = 24;
        }

        /// <summary>
        /// Copies the format, text, starting index and indents through the notifying setters.
        /// StyleName and StartingIndexInternal keep their defaults.
        /// </summary>
        public ListLevelStyle(ListLevelStyle source)
        {
            this.NumberingFormat = source.NumberingFormat;
            this.LevelText = source.LevelText;
            this.StartingIndex = source.StartingIndex;
            this.Indent = source.Indent;
            this.HangingIndent = source.HangingIndent;

            // Copies the values into this style's own SpanProperties, so later edits to the source
            // do not show up here.
            this.SpanProperties.CopyPropertiesFrom(source.SpanProperties);
        }

        /// <summary>
        /// The old and new values are those of the changed span property, but they are reported
        /// under the single name "SpanProperties".
        /// </summary>
        private void StylePropertyChanged(object sender, StylePropertyChangeEventArgs args)
        {
            this.OnPropertyValueChanged("SpanProperties", args.OldValue, args.NewValue);
        }

        internal event EventHandler<ListLevelPropertyChangeEventArgs> PropertyValueChanged;
        /// <summary>
        /// Raises the internal event with old and new values first, then PropertyChanged with the
        /// name only.
        /// </summary>
        protected internal virtual void OnPropertyValueChanged(string propertyName, object oldValue, object newValue)
        {
            if (this.PropertyValueChanged != null)
            {
                this.PropertyValueChanged(this, new ListLevelPropertyChangeEventArgs(propertyName, oldValue, newValue));
            }
            if (this.PropertyChanged != null)
            {
                this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
            }
        }

        /// <summary>
        /// Two styles are equal when the indents, format, level text and starting index match, and
        /// every span property of this style matches the other's. StyleName is not compared.
        /// </summary>
        public override bool Equals(object obj)
        {
            var otherLevelStyle = obj as ListLevelStyle;
            if (otherLevelStyle == null)
            {
                return false;
            }

            if (this.Indent != otherLevelStyle.Indent)
            {
                return false;
            }

            if (this.HangingIndent != otherLevelStyle.HangingIndent)
            {
                return false;
            }

            if (this.NumberingFormat != otherLevelStyle.NumberingFormat)
            {
                return false;
            }

            if (this.LevelText != otherLevelStyle.LevelText)
            {
                return false;
            }

            if (this.StartingIndex != otherLevelStyle.StartingIndex)
            {
                return false;
            }

            // The loop is driven by this style's property list. Each value is looked up in the
            // other style by the same definition.
            foreach (var propertyBase in this.SpanProperties.StyleProperties)
            {
                var otherStyleProperty = otherLevelStyle.SpanProperties.GetStyleProperty(propertyBase.PropertyDefinition);
                // object.Equals handles values that are null on either side.
                if (!object.Equals(propertyBase.GetValueAsObject(null), otherStyleProperty.GetValueAsObject(null)))
                {
                    return false;
                }
            }

            return true;
        }

        /// <summary>
        /// Hashes only members that Equals also compares, so equal styles get equal hashes.
        /// Changing these properties changes the hash while the object is held in a hashed
        /// collection.
        /// </summary>
        public override int GetHashCode()
        {
            List<object> propertyValues = new List<object>();
            propertyValues.Add(this.NumberingFormat);
            propertyValues.Add(this.LevelText);
            propertyValues.Add(this.StartingIndex);

            foreach (StylePropertyBase property in this.SpanProperties.StyleProperties)
            {
                propertyValues.Add(property.GetValueAsObject(null));
            }

            return TelerikHelper.GetCombinedHashCode(propertyValues.ToArray());
        }
        /// <summary>
        /// Raised after the internal PropertyValueChanged, with the same property name.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged;
    }
}
