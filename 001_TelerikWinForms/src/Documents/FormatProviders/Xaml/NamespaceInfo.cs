using System;
using System.Collections.Generic;
using System.Reflection;

namespace Telerik.WinForms.Documents.FormatProviders.Xaml
{
    /// <summary>
    /// The CLR namespace and assembly of a type, as XAML names it:
    /// "clr-namespace:Some.Namespace;assembly=SomeAssembly". Two infos are equal when both parts
    /// are.
    /// </summary>
    internal struct NamespaceInfo : IEquatable<NamespaceInfo>
    {
        private readonly string clrNamespace;
        private readonly string assemblyName;

        public NamespaceInfo(Type type)
        {
            this.clrNamespace = type.Namespace ?? string.Empty;
            this.assemblyName = type.Assembly.GetName().Name;
        }

        public NamespaceInfo(object instance)
            : this(instance.GetType())
        {
        }

        public string ClrNamespace
        {
            get { return this.clrNamespace ?? string.Empty; }
        }

        public string AssemblyName
        {
            get { return this.assemblyName ?? string.Empty; }
        }

        public string XamlNamespaceName
        {
            get { return "clr-namespace:" + this.ClrNamespace + ";assembly=" + this.AssemblyName; }
        }

        public bool Equals(NamespaceInfo other)
        {
            return this.ClrNamespace == other.ClrNamespace && this.AssemblyName == other.AssemblyName;
        }

        public override bool Equals(object obj)
        {
            return obj is NamespaceInfo && this.Equals((NamespaceInfo)obj);
        }

        public override int GetHashCode()
        {
            return this.ClrNamespace.GetHashCode() ^ (this.AssemblyName.GetHashCode() * 397);
        }

        public override string ToString()
        {
            return this.XamlNamespaceName;
        }
    }

    /// <summary>
    /// The values the public properties of a type have on a new instance, so the writer can leave
    /// out properties that still hold them. Types without a parameterless constructor have none.
    /// </summary>
    internal class DefaultValueBag
    {
        private readonly Dictionary<string, object> values = new Dictionary<string, object>();

        public DefaultValueBag(Type type)
        {
            ConstructorInfo constructor = type.GetConstructor(Type.EmptyTypes);
            if (constructor == null || type.IsAbstract)
            {
                return;
            }

            object instance;
            try
            {
                instance = constructor.Invoke(null);
            }
            catch (TargetInvocationException)
            {
                return;
            }

            foreach (PropertyInfo property in type.GetProperties(BindingFlags.Instance | BindingFlags.Public))
            {
                if (property.CanRead && property.GetIndexParameters().Length == 0)
                {
                    try
                    {
                        this.values[property.Name] = property.GetValue(instance, null);
                    }
                    catch (TargetInvocationException)
                    {
                    }
                }
            }
        }

        /// <summary>Whether the value is what the property holds on a new instance.</summary>
        public bool IsDefaultValue(string propertyName, object value)
        {
            object defaultValue;
            return this.values.TryGetValue(propertyName, out defaultValue) && object.Equals(defaultValue, value);
        }
    }
}
