// Stands in for the Telerik WinControls property system (Telerik.WinControls.dll): RadObject, RadProperty,
// RadPropertyMetadata and their event arguments. A per-object value store with defaults, change callbacks and
// simple one-way/two-way bindings between properties of two objects.
using System;
using System.Collections.Generic;
using System.ComponentModel;

namespace Telerik.WinControls
{
    public delegate void PropertyChangedCallback(RadObject d, RadPropertyChangedEventArgs e);
    public delegate void RadPropertyChangedEventHandler(object sender, RadPropertyChangedEventArgs e);
    public delegate void RadPropertyChangingEventHandler(object sender, RadPropertyChangingEventArgs args);

    [Flags]
    public enum ElementPropertyOptions
    {
        None = 0,
        AffectsLayout = 1,
        AffectsMeasure = 2,
        AffectsArrange = 4,
        AffectsParentMeasure = 8,
        AffectsParentArrange = 16,
        AffectsDisplay = 32,
        AffectsTheme = 64,
        InvalidatesLayout = 128,
        CanInheritValue = 256,
        Cancelable = 512
    }

    [Flags]
    public enum PropertyBindingOptions
    {
        OneWay = 1,
        TwoWay = 2,
        NoChangeNotify = 4,
        PreserveAsLocalValue = 8
    }

    public enum ValueSource
    {
        Unknown, DefaultValue, Inherited, Style, Local, PropertyBinding
    }

    public class RadPropertyMetadata
    {
        public RadPropertyMetadata() { }
        public RadPropertyMetadata(object defaultValue) { this.DefaultValue = defaultValue; }
        public RadPropertyMetadata(PropertyChangedCallback propertyChangedCallback) { this.PropertyChangedCallback = propertyChangedCallback; }
        public RadPropertyMetadata(object defaultValue, PropertyChangedCallback propertyChangedCallback)
        {
            this.DefaultValue = defaultValue;
            this.PropertyChangedCallback = propertyChangedCallback;
        }

        public object DefaultValue { get; set; }
        public PropertyChangedCallback PropertyChangedCallback { get; set; }
    }

    public class RadElementPropertyMetadata : RadPropertyMetadata
    {
        public RadElementPropertyMetadata() { }
        public RadElementPropertyMetadata(object defaultValue) : base(defaultValue) { }
        public RadElementPropertyMetadata(object defaultValue, ElementPropertyOptions options) : base(defaultValue) { this.Options = options; }
        public RadElementPropertyMetadata(object defaultValue, ElementPropertyOptions options, PropertyChangedCallback callback) : base(defaultValue, callback) { this.Options = options; }

        public ElementPropertyOptions Options { get; set; }
    }

    /// <summary>A registered property: name, type, owner and default metadata (overridable per type).</summary>
    public class RadProperty
    {
        private readonly Dictionary<Type, RadPropertyMetadata> overrides = new Dictionary<Type, RadPropertyMetadata>();

        private RadProperty(string name, Type propertyType, Type ownerType, RadPropertyMetadata metadata, bool attached)
        {
            this.Name = name;
            this.PropertyType = propertyType;
            this.OwnerType = ownerType;
            this.IsAttached = attached;
            if (metadata == null)
            {
                metadata = new RadPropertyMetadata();
            }

            // A value type without a default gets its type's default, as an unset value would read.
            if (metadata.DefaultValue == null && propertyType != null && propertyType.IsValueType && Nullable.GetUnderlyingType(propertyType) == null)
            {
                metadata.DefaultValue = Activator.CreateInstance(propertyType);
            }
            else if (metadata.DefaultValue != null && propertyType != null && !propertyType.IsInstanceOfType(metadata.DefaultValue))
            {
                metadata.DefaultValue = Coerce(metadata.DefaultValue, propertyType);
            }

            this.DefaultMetadata = metadata;
        }

        public string Name { get; private set; }
        public Type PropertyType { get; private set; }
        public Type OwnerType { get; private set; }
        public bool IsAttached { get; private set; }
        public RadPropertyMetadata DefaultMetadata { get; private set; }
        public string FullName { get { return this.OwnerType.FullName + "." + this.Name; } }

        public static RadProperty Register(string name, Type propertyType, Type ownerType, RadPropertyMetadata typeMetadata)
        {
            return new RadProperty(name, propertyType, ownerType, typeMetadata, false);
        }

        public static RadProperty RegisterAttached(string name, Type propertyType, Type ownerType, RadPropertyMetadata typeMetadata)
        {
            return new RadProperty(name, propertyType, ownerType, typeMetadata, true);
        }

        public void OverrideMetadata(Type forType, RadPropertyMetadata typeMetadata)
        {
            this.overrides[forType] = typeMetadata;
        }

        public RadPropertyMetadata GetMetadata(Type forType)
        {
            for (Type t = forType; t != null; t = t.BaseType)
            {
                RadPropertyMetadata m;
                if (this.overrides.TryGetValue(t, out m))
                {
                    return m;
                }
            }

            return this.DefaultMetadata;
        }

        public override string ToString() { return this.Name; }

        /// <summary>A value of another type than the property's is converted when it can be: numbers (0 for a double
        /// property) and types with a conversion operator (a System.Drawing.Color for a property of another colour type).</summary>
        internal static object Coerce(object value, Type type)
        {
            if (value == null || type == null || type.IsInstanceOfType(value))
            {
                return value;
            }

            try
            {
                if (value is IConvertible && typeof(IConvertible).IsAssignableFrom(type) && !type.IsEnum)
                {
                    return Convert.ChangeType(value, type, System.Globalization.CultureInfo.InvariantCulture);
                }

                foreach (Type owner in new[] { type, value.GetType() })
                {
                    foreach (System.Reflection.MethodInfo m in owner.GetMethods(System.Reflection.BindingFlags.Public | System.Reflection.BindingFlags.Static))
                    {
                        if ((m.Name == "op_Implicit" || m.Name == "op_Explicit") && m.ReturnType == type)
                        {
                            System.Reflection.ParameterInfo[] p = m.GetParameters();
                            if (p.Length == 1 && p[0].ParameterType.IsInstanceOfType(value))
                            {
                                return m.Invoke(null, new[] { value });
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
            }

            return value;
        }
    }

    public class RadPropertyChangedEventArgs : EventArgs
    {
        public RadPropertyChangedEventArgs(RadProperty property, RadPropertyMetadata metadata, object oldValue, object newValue)
        {
            this.Property = property;
            this.Metadata = metadata;
            this.OldValue = oldValue;
            this.NewValue = newValue;
        }

        public RadProperty Property { get; private set; }
        public RadPropertyMetadata Metadata { get; private set; }
        public object OldValue { get; private set; }
        public object NewValue { get; private set; }
    }

    public class RadPropertyChangingEventArgs : CancelEventArgs
    {
        public RadPropertyChangingEventArgs(RadProperty property, object oldValue, object newValue, RadPropertyMetadata metadata)
        {
            this.Property = property;
            this.OldValue = oldValue;
            this.NewValue = newValue;
            this.Metadata = metadata;
        }

        public RadProperty Property { get; private set; }
        public object OldValue { get; private set; }
        public object NewValue { get; set; }
        public RadPropertyMetadata Metadata { get; private set; }
    }

    /// <summary>Base of every element: keeps property values, raises change notifications, binds properties.</summary>
    public class RadObject : INotifyPropertyChanged, IDisposable
    {
        private readonly Dictionary<RadProperty, object> localValues = new Dictionary<RadProperty, object>();
        private Dictionary<RadProperty, object> defaultOverrides;
        private List<PropertyBinding> bindings;
        private bool disposing;

        public event PropertyChangedEventHandler PropertyChanged;
        public event RadPropertyChangedEventHandler RadPropertyChanged;
        public event RadPropertyChangingEventHandler RadPropertyChanging;
        public event EventHandler Disposed;

        public bool IsDisposed { get; private set; }
        public bool IsDisposing { get { return this.disposing; } }

        public virtual object GetValue(RadProperty property)
        {
            object value;
            if (this.localValues.TryGetValue(property, out value))
            {
                return value;
            }

            return this.GetDefaultValue(property);
        }

        public virtual ValueUpdateResult SetValue(RadProperty property, object value)
        {
            value = RadProperty.Coerce(value, property.PropertyType);
            object oldValue = this.GetValue(property);
            bool hadLocal = this.localValues.ContainsKey(property);
            if (hadLocal && object.Equals(oldValue, value))
            {
                return ValueUpdateResult.NotChanged;
            }

            RadPropertyMetadata metadata = property.GetMetadata(this.GetType());
            if (!object.Equals(oldValue, value))
            {
                RadPropertyChangingEventArgs changing = new RadPropertyChangingEventArgs(property, oldValue, value, metadata);
                this.OnPropertyChanging(changing);
                if (changing.Cancel)
                {
                    return ValueUpdateResult.Canceled;
                }

                value = changing.NewValue;
            }

            this.localValues[property] = value;
            if (object.Equals(oldValue, value))
            {
                return ValueUpdateResult.NotChanged;
            }

            this.RaiseChanged(property, metadata, oldValue, value);
            return ValueUpdateResult.Updated;
        }

        public virtual void ClearValue(RadProperty property)
        {
            if (!this.localValues.ContainsKey(property))
            {
                return;
            }

            object oldValue = this.GetValue(property);
            this.localValues.Remove(property);
            object newValue = this.GetValue(property);
            if (!object.Equals(oldValue, newValue))
            {
                this.RaiseChanged(property, property.GetMetadata(this.GetType()), oldValue, newValue);
            }
        }

        public void ResetValue(RadProperty property)
        {
            this.ClearValue(property);
        }

        /// <summary>
        /// This stub reports only Local or DefaultValue. Telerik's RadObject also reports Style,
        /// Inherited and PropertyBinding sources. Because BindProperty here copies the source value
        /// in through SetValue, a bound property reads as Local.
        /// </summary>
        public ValueSource GetValueSource(RadProperty property)
        {
            return this.localValues.ContainsKey(property) ? ValueSource.Local : ValueSource.DefaultValue;
        }

        /// <summary>Makes the default of a property on this object another value (kept below local values).</summary>
        protected void SetDefaultValueOverride(RadProperty property, object value)
        {
            object oldValue = this.GetValue(property);
            if (this.defaultOverrides == null)
            {
                this.defaultOverrides = new Dictionary<RadProperty, object>();
            }

            this.defaultOverrides[property] = value;
            object newValue = this.GetValue(property);
            if (!object.Equals(oldValue, newValue))
            {
                this.RaiseChanged(property, property.GetMetadata(this.GetType()), oldValue, newValue);
            }
        }

        protected virtual object GetDefaultValue(RadProperty property)
        {
            object value;
            if (this.defaultOverrides != null && this.defaultOverrides.TryGetValue(property, out value))
            {
                return value;
            }

            return property.GetMetadata(this.GetType()).DefaultValue;
        }

        /// <summary>Binds a property of this object to a property of another object.</summary>
        public void BindProperty(RadProperty propertyToBind, RadObject sourceObject, RadProperty sourceProperty, PropertyBindingOptions options)
        {
            this.UnbindProperty(propertyToBind);
            PropertyBinding binding = new PropertyBinding(this, propertyToBind, sourceObject, sourceProperty, options);
            if (this.bindings == null)
            {
                this.bindings = new List<PropertyBinding>();
            }

            this.bindings.Add(binding);
            this.SetValue(propertyToBind, sourceObject.GetValue(sourceProperty));
        }

        public void UnbindProperty(RadProperty boundProperty)
        {
            if (this.bindings == null)
            {
                return;
            }

            foreach (PropertyBinding b in this.bindings.FindAll(x => x.Target == boundProperty))
            {
                b.Detach();
                this.bindings.Remove(b);
            }
        }

        private void RaiseChanged(RadProperty property, RadPropertyMetadata metadata, object oldValue, object newValue)
        {
            RadPropertyChangedEventArgs e = new RadPropertyChangedEventArgs(property, metadata, oldValue, newValue);
            this.OnPropertyChanged(e);
            if (metadata != null && metadata.PropertyChangedCallback != null)
            {
                metadata.PropertyChangedCallback(this, e);
            }
        }

        protected virtual void OnPropertyChanging(RadPropertyChangingEventArgs args)
        {
            RadPropertyChangingEventHandler handler = this.RadPropertyChanging;
            if (handler != null)
            {
                handler(this, args);
            }
        }

        protected virtual void OnPropertyChanged(RadPropertyChangedEventArgs e)
        {
            RadPropertyChangedEventHandler handler = this.RadPropertyChanged;
            if (handler != null)
            {
                handler(this, e);
            }

            this.OnNotifyPropertyChanged(e.Property.Name);
        }

        protected virtual void OnNotifyPropertyChanged(string propertyName)
        {
            this.OnNotifyPropertyChanged(new PropertyChangedEventArgs(propertyName));
        }

        protected virtual void OnNotifyPropertyChanged(PropertyChangedEventArgs e)
        {
            PropertyChangedEventHandler handler = this.PropertyChanged;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        public void Dispose()
        {
            if (this.IsDisposed || this.disposing)
            {
                return;
            }

            this.disposing = true;
            this.DisposeManagedResources();
            this.DisposeUnmanagedResources();
            if (this.bindings != null)
            {
                foreach (PropertyBinding b in this.bindings)
                {
                    b.Detach();
                }

                this.bindings.Clear();
            }

            this.disposing = false;
            this.IsDisposed = true;
            EventHandler handler = this.Disposed;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }

            GC.SuppressFinalize(this);
        }

        protected virtual void DisposeManagedResources() { }
        protected virtual void DisposeUnmanagedResources() { }

        private sealed class PropertyBinding
        {
            private readonly RadObject owner;
            private readonly RadObject source;
            private readonly RadProperty sourceProperty;
            private readonly PropertyBindingOptions options;
            private bool updating;

            public PropertyBinding(RadObject owner, RadProperty target, RadObject source, RadProperty sourceProperty, PropertyBindingOptions options)
            {
                this.owner = owner;
                this.Target = target;
                this.source = source;
                this.sourceProperty = sourceProperty;
                this.options = options;
                source.RadPropertyChanged += this.OnSourceChanged;
                if ((options & PropertyBindingOptions.TwoWay) != 0)
                {
                    owner.RadPropertyChanged += this.OnTargetChanged;
                }
            }

            public RadProperty Target { get; private set; }

            public void Detach()
            {
                this.source.RadPropertyChanged -= this.OnSourceChanged;
                this.owner.RadPropertyChanged -= this.OnTargetChanged;
            }

            private void OnSourceChanged(object sender, RadPropertyChangedEventArgs e)
            {
                if (e.Property == this.sourceProperty && !this.updating)
                {
                    this.updating = true;
                    try { this.owner.SetValue(this.Target, e.NewValue); }
                    finally { this.updating = false; }
                }
            }

            private void OnTargetChanged(object sender, RadPropertyChangedEventArgs e)
            {
                if (e.Property == this.Target && !this.updating)
                {
                    this.updating = true;
                    try { this.source.SetValue(this.sourceProperty, e.NewValue); }
                    finally { this.updating = false; }
                }
            }
        }
    }

    public enum ValueUpdateResult
    {
        NotUpdated, Updating, Updated, Canceled, NotChanged
    }
}
