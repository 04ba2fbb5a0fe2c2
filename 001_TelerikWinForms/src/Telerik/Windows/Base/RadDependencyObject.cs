using System;
using System.Collections;
using System.Collections.Generic;

namespace Telerik.Windows.Base
{
    /// <summary>
    /// Custom dependency object
    /// </summary>
    public abstract class RadDependencyObject
    {
        /// <summary>
        /// Created lazily, so objects that never set a value allocate no dictionary.
        /// </summary>
        private IDictionary<RadDependencyProperty, object> dependencyPropertyValues;

        /// <summary>
        /// Holds only explicitly set values, including an explicit null; anything absent falls back
        /// to the metadata default.
        /// </summary>
        internal IDictionary<RadDependencyProperty, object> DependencyPropertyValues
        {
            get
            {
                if (this.dependencyPropertyValues == null)
                {
                    this.dependencyPropertyValues = new Dictionary<RadDependencyProperty, object>();
                }

                return this.dependencyPropertyValues;
            }
        }

        /// <summary>
        /// Method to get value object - similar to DependencyObject
        /// </summary>
        /// <param name="dependencyProperty">The RadDependencyProperty</param>
        /// <returns>The default value of RadDependencyProperty</returns>
        public object GetValue(RadDependencyProperty dependencyProperty)
        {
            if (dependencyProperty == null)
            {
                throw new ArgumentNullException("dependencyProperty");
            }

            object result;

            if (!this.DependencyPropertyValues.TryGetValue(dependencyProperty, out result))
            {
                // Metadata is never null after registration, but DefaultValue may be null.
                return dependencyProperty.DefaultMetadata.DefaultValue;
            }

            return result;
        }

        /// <summary>
        /// set value function - similar to DependencyObject
        /// </summary>
        /// <param name="dependencyProperty">The RadDependencyProperty</param>
        /// <param name="value">New value</param>
        public void SetValue(RadDependencyProperty dependencyProperty, object value)
        {
            if (dependencyProperty == null)
            {
                throw new ArgumentNullException("dependencyProperty");
            }

            // Non-attached properties may only be set on their owner type or a subclass; attached
            // properties may be set on any object.
            if (!dependencyProperty.IsAttached
               && !dependencyProperty.OwnerType.IsAssignableFrom(this.GetType()))
            {
                throw new InvalidOperationException(
                    string.Format("Dependency Object type '{0}' doesn't define this DependencyProperty '{1}:{2}'.",
                                    this.GetType().FullName,
                                    dependencyProperty.Name,
                                    dependencyProperty.OwnerType.FullName));
            }

            // Null is always accepted, even for value-type properties, and is stored as set rather
            // than reverting to the default.
            if (value != null && !dependencyProperty.PropertyType.IsAssignableFrom(value.GetType()))
            {
                throw new ArgumentException(
                    string.Format("Type '{0}' for dependency property '{1}' does not match with value type '{2}'.",
                                        dependencyProperty.PropertyType.FullName,
                                        dependencyProperty.Name,
                                        value.GetType().FullName),
                                    "value");
            }

            IDictionary<RadDependencyProperty, object> dependencyPropertyValues = this.DependencyPropertyValues;

            object oldValue = null;
            if (dependencyPropertyValues.TryGetValue(dependencyProperty, out oldValue))
            {
                dependencyPropertyValues[dependencyProperty] = value;
            }
            else
            {
                // The first assignment reports UnsetValue as the old value, not the default, so
                // callbacks can tell first-set from change.
                oldValue = RadDependencyProperty.UnsetValue;
                dependencyPropertyValues.Add(dependencyProperty, value);
            }

            RadDependencyPropertyChangedEventArgs e = new RadDependencyPropertyChangedEventArgs();
            e.Property = dependencyProperty;
            e.OldValue = oldValue;
            e.NewValue = value;

            // The callback fires on every SetValue, even when the new value equals the old one.
            this.OnPropertyChanged(e);
        }

        /// <summary>
        /// This method is invoked every time a property value is changed
        /// </summary>
        /// <param name="e">contains the change information</param>
        protected virtual void OnPropertyChanged(RadDependencyPropertyChangedEventArgs e)
        {
            if (e.Property == null)
            {
                throw new ArgumentNullException("e.Property");
            }

            RadPropertyMetadata metadata = e.Property.DefaultMetadata;
            if (metadata != null && metadata.PropertyChangedCallback != null)
            {
                metadata.PropertyChangedCallback(this, e);
            }
        }
    }

    /// <summary>
    /// Represents a custom dependency property
    /// </summary>
    public sealed class RadDependencyProperty
    {
        /// <summary>
        /// ValueObject marker for not set property
        /// </summary>
        public static readonly object UnsetValue = new object();

        /// <summary>
        /// Keyed by hash code (name XOR owner type). Two different pairs with equal hashes will
        /// also be rejected as duplicates.
        /// </summary>
        private static IDictionary<int, RadDependencyProperty> dependencyProperties =
            new Dictionary<int, RadDependencyProperty>();

        /// <summary>
        /// Gets the default metadata of the dependency property object.
        /// </summary>
        public RadPropertyMetadata DefaultMetadata { get; private set; }

        /// <summary>
        /// Gets a value indicating whether this instance is attached.
        /// </summary>
        public bool IsAttached { get; private set; }

        /// <summary>
        /// Gets the name of the dependency property object.
        /// </summary>
        public string Name { get; private set; }

        /// <summary>
        /// Gets the type of the dependency property owner.
        /// </summary>
        public Type OwnerType { get; private set; }

        /// <summary>
        /// Gets the type of the dependency property registered.
        /// </summary>
        public Type PropertyType { get; private set; }

        private RadDependencyProperty(string name, Type propertyType, Type ownerType,
            RadPropertyMetadata defaultMetadata, bool isAttached)
        {
            this.Name = name;
            this.PropertyType = propertyType;
            this.OwnerType = ownerType;
            this.IsAttached = isAttached;
            this.DefaultMetadata = defaultMetadata;
        }

        /// <summary>
        /// Registers a new dependency property to be used.
        /// </summary>
        /// <param name="name">The name of the new dependency property object.</param>
        /// <param name="propertyType">The type of the new dependency property object.</param>
        /// <param name="ownerType">The owner type of the new dependency property object.</param>
        /// <returns>
        /// The new registered dependency property object.
        /// </returns>
        public static RadDependencyProperty Register(string name,
            Type propertyType, Type ownerType)
        {
            return ValidateAndRegister(name, propertyType, ownerType, null, false);
        }

        /// <summary>
        /// Registers a new dependency property to be used.
        /// </summary>
        /// <param name="name">The name of the new dependency property object.</param>
        /// <param name="propertyType">The type of the new dependency property object.</param>
        /// <param name="ownerType">The owner type of the new dependency property object.</param>
        /// <param name="defaultMetadata">This default metadata value to be used.</param>
        /// <returns>
        /// The new registered dependency property object.
        /// </returns>
        public static RadDependencyProperty Register(string name,
            Type propertyType, Type ownerType, RadPropertyMetadata defaultMetadata)
        {
            return ValidateAndRegister(name, propertyType, ownerType, defaultMetadata, false);
        }

        /// <summary>
        /// Registers a new attached dependency property to be used.
        /// </summary>
        /// <param name="name">The name of the new dependency property object.</param>
        /// <param name="propertyType">The type of the new dependency property object.</param>
        /// <param name="ownerType">The owner type of the new dependency property object.</param>
        /// <returns>
        /// The new registered dependency property object.
        /// </returns>
        public static RadDependencyProperty RegisterAttached(string name,
            Type propertyType, Type ownerType)
        {
            return ValidateAndRegister(name, propertyType, ownerType, null, true);
        }

        /// <summary>
        /// Registers a new attached dependency property to be used.
        /// </summary>
        /// <param name="name">The name of the new dependency property object.</param>
        /// <param name="propertyType">The type of the new dependency property object.</param>
        /// <param name="ownerType">The owner type of the new dependency property object.</param>
        /// <param name="defaultMetadata">This default metadata value to be used.</param>
        /// <returns>
        /// The new registered dependency property object.
        /// </returns>
        public static RadDependencyProperty RegisterAttached(string name,
            Type propertyType, Type ownerType, RadPropertyMetadata defaultMetadata)
        {
            return ValidateAndRegister(name, propertyType, ownerType, defaultMetadata, true);
        }

        private static RadDependencyProperty ValidateAndRegister(string name,
            Type propertyType, Type ownerType, RadPropertyMetadata defaultMetadata, bool isAttached)
        {
            // When no metadata is given, one is created holding the default value of propertyType.
            // If that value cannot be created, it throws InvalidOperationException.
            if (string.IsNullOrEmpty(name))
            {
                throw new ArgumentException("The argument 'name' is null or empty.");
            }

            if (propertyType == null)
            {
                throw new ArgumentNullException("propertyType");
            }

            if (ownerType == null)
            {
                throw new ArgumentNullException("ownerType");
            }

            RadPropertyMetadata finalizedMetadata = null;
            if (defaultMetadata == null)
            {
                try
                {
                    finalizedMetadata = new RadPropertyMetadata(
                        propertyType.IsValueType ? Activator.CreateInstance(propertyType) : null);
                }
                catch
                {
                    throw new InvalidOperationException(
                        string.Format("Cannot create default value of metadata from type {0}.", propertyType.FullName));
                }
            }
            else
            {
                finalizedMetadata = defaultMetadata;
            }

            RadDependencyProperty property = new RadDependencyProperty(
                name, propertyType, ownerType, finalizedMetadata, isAttached);

            // The registry is shared by every thread, so the check and the add happen under one
            // lock.
            lock (((ICollection)dependencyProperties).SyncRoot)
            {
                if (dependencyProperties.ContainsKey(property.GetHashCode()))
                {
                    throw new InvalidOperationException(
                        string.Format("DependencyProperty '{0}' could not be registered.  A property with the same name already exists for type '{1}'", name, ownerType.FullName));
                }

                dependencyProperties.Add(property.GetHashCode(), property);
            }

            return property;
        }

        /// <summary>
        /// Returns string representation of the instance.
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            return this.Name;
        }

        /// <summary>
        /// Returns hashcode of the instance.
        /// </summary>
        /// <returns></returns>
        public override int GetHashCode()
        {
            // Must stay consistent with the registry key; changing it changes duplicate detection.
            return this.Name.GetHashCode() ^ this.OwnerType.GetHashCode();
        }
    }

    /// <summary>
    /// Provides data for the <see cref="RadDependencyObject.OnPropertyChanged"/> method.
    /// </summary>
    public struct RadDependencyPropertyChangedEventArgs
    {
        /// <summary>
        /// Gets the new property value.
        /// </summary>
        public object NewValue { get; internal set; }

        /// <summary>
        /// Gets the old property value.
        /// </summary>
        public object OldValue { get; internal set; }

        /// <summary>
        /// Gets the property, which value was changed.
        /// </summary>
        public RadDependencyProperty Property { get; internal set; }
    }

    /// <summary>
    /// This class is used to define the default value of a given RadDependencyProperty
    /// </summary>
    public class RadPropertyMetadata
    {
        /// <summary>
        /// Instantiates a new instance of RadPropertyMetadata using the specified default value.
        /// </summary>
        /// <param name="defaultValue">The property default value.</param>
        public RadPropertyMetadata(object defaultValue)
            : this(defaultValue, null)
        {
        }

        /// <summary>
        /// Instantiates a new instance of RadPropertyMetadata using the specified callback.
        /// </summary>
        /// <param name="propertyChangedCallback">The property changed callback.</param>
        public RadPropertyMetadata(RadPropertyChangedCallback propertyChangedCallback)
            : this(null, propertyChangedCallback)
        {
        }

        /// <summary>
        /// Instantiates a new instance of RadPropertyMetadata using the specified default value and callback.
        /// </summary>
        /// <param name="defaultValue">The property default value.</param>
        /// <param name="propertyChangedCallback">The property changed callback.</param>
        public RadPropertyMetadata(object defaultValue, RadPropertyChangedCallback propertyChangedCallback)
        {
            this.DefaultValue = defaultValue;
            this.PropertyChangedCallback = propertyChangedCallback;
        }

        /// <summary>
        /// Gets the default value.
        /// </summary>
        public object DefaultValue { get; private set; }

        internal RadPropertyChangedCallback PropertyChangedCallback { get; private set; }
    }
}

namespace Telerik.Windows.Base
{
    /// <summary>Called when the value of a dependency property of the object changed.</summary>
    public delegate void RadPropertyChangedCallback(RadDependencyObject sender, RadDependencyPropertyChangedEventArgs e);
}
