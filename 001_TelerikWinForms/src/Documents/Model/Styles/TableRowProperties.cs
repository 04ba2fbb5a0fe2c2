using System;

namespace Telerik.WinForms.Documents.Model.Styles
{
    /// <summary>
    /// Represents the style properties of a <see cref="TableRow" />.
    /// </summary>
    public class TableRowProperties : DocumentElementPropertiesBase
    {
        /// <summary>
        /// Assigned in InitProperties; a null resolved height makes the getter throw.
        /// </summary>
        internal StyleProperty<Nullable<double>, TableRowProperties> heightProperty;

        /// <summary>
        /// Gets the minimum height of the table row.
        /// </summary>
        [XamlSerializable]
        public double Height
        {
            get
            {
                // Height is a minimum; .Value throws when no level of the style chain supplies
                // one.
                return this.heightProperty.GetValueOrDefault().Value;
            }
            set
            {
                this.heightProperty.SetValue(value);
            }
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableRowProperties"/> class.
        /// <param name="owner">The associated <see cref="StyleDefinition"/></param>
        /// </summary>
        public TableRowProperties(StyleDefinition owner)
            : base(owner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableRowProperties"/> class.
        /// <param name="owner">The associated <see cref="DocumentElement"/></param>
        /// </summary>
        public TableRowProperties(DocumentElement owner)
            : base(owner)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableRowProperties"/> class.
        /// </summary>
        [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
        [System.ComponentModel.Browsable(false)]
        public TableRowProperties()
        {
        }

        /// <summary>
        /// Inits all style properties.
        /// </summary>
        protected override void InitProperties()
        {
            this.heightProperty = new StyleProperty<Nullable<double>, TableRowProperties>(this, TableRow.HeightProperty);
        }

        /// <summary>
        /// Creates an instance of the <see cref="DocumentElementPropertiesBase"/> class.
        /// </summary>
        /// <returns>Created instance.</returns>
        protected override DocumentElementPropertiesBase CreateInstance()
        {
            // The copy is bound to the owning element even when this instance belongs to a style.
            return new TableRowProperties(this.OwnerDocumentElement);
        }
    }
}
