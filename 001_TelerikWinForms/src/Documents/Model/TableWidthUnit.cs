using System;
using System.ComponentModel;

namespace Telerik.WinForms.Documents.Model
{
    /// <summary>
    /// Represents a width of a table.
    /// </summary>
    [TypeConverter(typeof(TableWidthUnitConverter))]
    public class TableWidthUnit
    {
        /// <summary>
        /// Gets the type of the TableWidthUnit.
        /// </summary>
        /// <value>The type.</value>
        public TableWidthUnitType Type
        {
            get;
            private set;
        }

        /// <summary>
        /// Gets the value of the TableWidthUnit.
        /// </summary>
        /// <value>The value.</value>
        public double Value
        {
            get;
            private set;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableWidthUnit" /> class.
        /// </summary>
        /// <param name="type">The type.</param>
        /// <param name="value">The value.</param>
        public TableWidthUnit(TableWidthUnitType type, double value)
        {
            this.Type = type;
            this.Value = value;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableWidthUnit" /> class.
        /// </summary>
        /// <param name="value">The value.</param>
        public TableWidthUnit(double value)
            : this(TableWidthUnitType.Fixed, value)
        { 
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TableWidthUnit" /> class.
        /// </summary>
        /// <param name="type">The type.</param>
        public TableWidthUnit(TableWidthUnitType type)
            : this(type, double.NaN)
        { 
        }

        /// <summary>
        /// Calculates the actual width.
        /// </summary>
        /// <param name="availableWidth">Width of the available.</param>
        public float? Calculate(float availableWidth)
        {
            switch (this.Type)
            {
                case TableWidthUnitType.Fixed:
                    return (float)this.Value;
                case TableWidthUnitType.Percent:
                    // For example, 50 percent of 600 gives 300.
                    return (float)(availableWidth * this.Value) / 100f;
            }

            // Any type other than Fixed or Percent, such as Auto, has no computed width.
            return null;
        }

        /// <summary>
        /// Determines whether the specified <see cref="System.Object" />, is equal to this instance.
        /// </summary>
        /// <param name="obj">The <see cref="System.Object" /> to compare with this instance.</param>
        /// <returns>
        /// 	<c>true</c> if the specified <see cref="System.Object" /> is equal to this instance; otherwise, <c>false</c>.
        /// </returns>
        public override bool Equals(object obj)
        {
            if (!(obj is TableWidthUnit))
            {
                return false;
            }

            TableWidthUnit other = (TableWidthUnit)obj;

            if (this.Type != other.Type)
            {
                return false;
            }

            // Auto units are equal whatever their value, since it is NaN and NaN never equals
            // itself.
            if (this.Type == TableWidthUnitType.Auto)
            {
                return true;
            }

            return this.Value == other.Value;
        }

        /// <summary>
        /// Returns a hash code for this instance.
        /// </summary>
        /// <returns>
        /// A hash code for this instance, suitable for use in hashing algorithms and data structures like a hash table. 
        /// </returns>
        public override int GetHashCode()
        {
            // Two Auto units hash the same because both hold NaN from the type-only constructor.
            return this.Value.GetHashCode() ^ this.Type.GetHashCode();
        }

        /// <summary>
        /// Implements the operator ==.
        /// </summary>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        /// <returns>The result of the operator.</returns>
        public static bool operator ==(TableWidthUnit left, TableWidthUnit right)
        {
            if (object.ReferenceEquals(left, null))
            {
                return object.ReferenceEquals(right, null);
            }

            return left.Equals(right);
        }

        /// <summary>
        /// Implements the operator !=.
        /// </summary>
        /// <param name="left">The left.</param>
        /// <param name="right">The right.</param>
        /// <returns>The result of the operator.</returns>
        public static bool operator !=(TableWidthUnit left, TableWidthUnit right)
        {
            if (object.ReferenceEquals(left, null))
            {
                return !object.ReferenceEquals(right, null);
            }

            return !left.Equals(right);
        }
    }
}
