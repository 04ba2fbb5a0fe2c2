/*
 * Caches reflection results per Type in a process-wide dictionary, so properties, methods and
 * custom attributes are reflected only once. Property and method tables are built lazily on first
 * use and keyed case-insensitively. Attribute lookups are cached per requested attribute type.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;

namespace WeldaVan.BusinessObjects
{
    public class ReflectionCache
    {
        internal ReflectionCache(Type type)
        {
            Type = type;
            // Because the keys are case-insensitive, GetProperty("name") finds a property called
            // Name. Methods are grouped by name, so overloads share one entry.
            publicInstanceProperties = new Lazy<Dictionary<string, PropertyInfo>>(() => Type.GetProperties().ToDictionary(p => p.Name, p => p, StringComparer.OrdinalIgnoreCase));
            publicInstanceMethods = new Lazy<Dictionary<string, MethodInfo[]>>(() => Type.GetMethods().GroupBy(m => m.Name).ToDictionary(g => g.Key, g => g.ToArray(), StringComparer.OrdinalIgnoreCase));
            attributes = new Lazy<Dictionary<Type, Attribute[]>>(() => Type.GetCustomAttributes().GroupBy(g => g.GetType()).ToDictionary(g => g.Key, g => g.ToArray()));
        }
        private static ConcurrentDictionary<Type, ReflectionCache> cache = new ConcurrentDictionary<Type, ReflectionCache>();
        private Lazy<Dictionary<string, PropertyInfo>> publicInstanceProperties;
        public IEnumerable<PropertyInfo> PublicInstanceProperties => publicInstanceProperties.Value.Values;

        private Lazy<Dictionary<string, MethodInfo[]>> publicInstanceMethods;
        public IEnumerable<MethodInfo> PublicInstanceMethods => publicInstanceMethods.Value.Values.SelectMany(m => m);

        public Type Type { get; private set; }

        public ConcurrentDictionary<Type, Attribute[]> Attributes { get; private set; } = new ConcurrentDictionary<Type, Attribute[]>();

        private Lazy<Dictionary<Type, Attribute[]>> attributes;

        public PropertyInfo GetProperty(string name)
        {
            if (publicInstanceProperties.Value.ContainsKey(name))
            {
                return publicInstanceProperties.Value[name];
            }
            return null;
        }

        /// <summary>
        /// The first call stores the result in Attributes under the requested attribute type. An
        /// attribute the Type does not carry gives an empty sequence.
        /// </summary>
        public IEnumerable<TAttribute> GetAttribute<TAttribute>() where TAttribute : Attribute => GetAttribute(typeof(TAttribute)).Cast<TAttribute>();

        public IEnumerable<Attribute> GetAttribute(Type attribute)
        {
            return this.Attributes.GetOrAdd(attribute, t => Type.GetCustomAttributes(t).ToArray());
        }

        public IEnumerable<MethodInfo> GetMethods(string methodName)
        {
            if (publicInstanceMethods.Value.ContainsKey(methodName))
            {
                return publicInstanceMethods.Value[methodName];
            }
            return Enumerable.Empty<MethodInfo>();
        }

        /// <summary>
        /// Requires the exact sequence of parameter types, so a method declared with a base type of
        /// a requested type is not found. Returns null when nothing matches.
        /// </summary>
        public MethodInfo GetMethod(string methodName, Type[] parameters)
        {
            return GetMethods(methodName).FirstOrDefault(m => parameters.SequenceEqual(m.GetParameters().Select(p => p.ParameterType)));
        }

        public static ReflectionCache Get<TObject>()
        {
            return Get(typeof(TObject));
        }
        public static ReflectionCache Get(object obj)
        {
            return Get(obj.GetType());
        }
        public static ReflectionCache Get(Type type)
        {
            // Each Type gets one instance for the life of the process, shared by every caller.
            return cache.GetOrAdd(type, t => new ReflectionCache(t));
        }
    }
}
