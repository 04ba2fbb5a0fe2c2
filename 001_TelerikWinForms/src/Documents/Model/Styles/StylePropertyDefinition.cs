using System;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Defines a style property.
    /// </summary>
    /// <typeparam name="TValue">The value type of the property.</typeparam>
    /// <typeparam name="TProperties">The container type of the property.</typeparam>
    public class StylePropertyDefinition<TValue, TProperties> : IStylePropertyDefinition
        where TProperties : DocumentElementPropertiesBase
    {
        readonly Type propertyValueType = typeof(TValue);
        readonly Type propertyContainerType = typeof(TProperties);
        private readonly int globalPropertyIndex;

        #region Constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="StylePropertyDefinition&lt;TValue, TProperties&gt;"/> class.
        /// </summary>
        /// <param name="propertyName">A string representing the name of the property.</param>
        /// <param name="propertyOptions">The options defining the behavior of the property.</param>
        /// <param name="propertySelector">A func used to select the <see cref="StyleProperty&lt;TValue, TProperties&gt;"/>.</param>
        /// <param name="defaultValue">The value of the property if it was not set in the document element or its style.</param>
        public StylePropertyDefinition(string propertyName, StylePropertyOptions propertyOptions, Selector<TProperties, StyleProperty<TValue, TProperties>> propertySelector, TValue defaultValue)
            : this(propertyName, propertyOptions, defaultValue)
        {
            // Set only by this overload; definitions built with the three-argument constructor
            // leave PropertySelector null.
            this.PropertySelector = propertySelector;
        }

        /// <summary>
        /// Creates a definition without a selector; style properties are then found through
        /// DocumentElementPropertiesBase.GetStyleProperty.
        /// </summary>
        public StylePropertyDefinition(string propertyName, StylePropertyOptions propertyOptions, TValue defaultValue)
        {
            // Each definition takes the next value from the shared generator, so every instance
            // gets its own global index, even two built with the same name.
            this.globalPropertyIndex = GlobalPropertyIndexGenerator.GetNext();
            this.PropertyName = propertyName;
            this.PropertyOptions = propertyOptions;
            this.DefaultValue = defaultValue;
        }

        #endregion

        /// <summary>
        /// Index assigned once at construction and never changed afterwards.
        /// </summary>
        public int GlobalPropertyIndex
        {
            get
            {
                return this.globalPropertyIndex;
            }
        }

        /// <summary>
        /// Gets the name of the property definition.
        /// </summary>
        /// <value>The name of the property.</value>
        public string PropertyName { get; private set; }

        /// <summary>
        /// Gets the options of the style property.
        /// </summary>
        /// <value>The options of the style property.</value>
        public StylePropertyOptions PropertyOptions { get; private set; }

        /// <summary>
        /// Gets the default value of the property.
        /// </summary>
        /// <value>The default value of the property.</value>
        public TValue DefaultValue { get; private set; }

        /// <summary>
        /// Always typeof(TValue), captured when the instance is created.
        /// </summary>
        public Type PropertyValueType
        {
            get { return this.propertyValueType; }
        }

        /// <summary>
        /// Always typeof(TProperties), the properties class that holds this property.
        /// </summary>
        public Type PropertyContainerType
        {
            get { return this.propertyContainerType; }
        }

        /// <summary>
        /// Gets a func used to select the <see cref="StyleProperty&lt;TValue, TProperties&gt;"/>.
        /// </summary>
        /// <value>A func used to select the <see cref="StyleProperty&lt;TValue, TProperties&gt;"/>.</value>
        [EditorBrowsable(EditorBrowsableState.Never)]
        [Browsable(false)]
        [Obsolete("Use GetStyleProperty method of DocumentElementPropertiesBase class instead.")]
        public Selector<TProperties, StyleProperty<TValue, TProperties>> PropertySelector { get; private set; }

        /// <summary>
        /// Clears the element's own value for this property; element and its Properties must be
        /// non-null.
        /// </summary>
        public void ClearValue(DocumentElement element)
        {
            // The cast to the interface selects the GetStyleProperty overload that takes an
            // IStylePropertyDefinition.
            var styleProperty = element.Properties.GetStyleProperty((IStylePropertyDefinition)this);
            styleProperty.ClearValue();
        }
    }
}
