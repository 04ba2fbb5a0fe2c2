using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Linq;
using System.Reflection;
using System.Linq.Expressions;
using WeldaVan.BusinessObjects.Attributes;
using WeldaVan.BusinessObjects.Logic;
using System.Collections.Generic;
using System.Collections.Concurrent;

namespace WeldaVan.BusinessObjects.Data
{
    /// <summary>
    /// Per-type metadata for entities, built once per type and shared through Of.
    /// </summary>
    public class EntityConfiguration
    {
        public const string SYSTEMOBJECTSKEY = "SystemObjectsKey";
        /// <summary>
        /// Access to the lower level/internal reflection object.
        /// </summary>
        internal ReflectionCache Reflector { get; private set; }

        /// <summary>
        /// One configuration per entity type, shared across threads.
        /// </summary>
        private static ConcurrentDictionary<Type, EntityConfiguration> configurations = new ConcurrentDictionary<Type, EntityConfiguration>();

        /// <summary>
        /// Retrieves the system object key if one is specified on the entity.
        /// </summary>
        public PropertyInfo SystemObjectsKeyProperty { get { return Reflector.GetProperty(SYSTEMOBJECTSKEY); } }

        private Lazy<PropertyInfo[]> keyProperties;
        /// <summary>
        /// Retrieves an array of the <see cref="PropertyInfo"/>s (if any) marked with the <see cref="KeyAttribute"/>.
        /// </summary>
        public PropertyInfo[] KeyProperties { get { return keyProperties.Value; } }

        private Lazy<Dictionary<string, PropertyInfo>> ancestors;
        public Dictionary<string, PropertyInfo> Ancestors { get { return ancestors.Value; } }

        /// <summary>
        /// Retrieves the first property whose type name ends with "Xtra".
        /// </summary>
        public PropertyInfo XtraProperty { get { return Reflector.PublicInstanceProperties.FirstOrDefault(p => p.PropertyType.Name.EndsWith("Xtra")); } }

        /// <summary>
        /// The type of the object this configuration was built for.
        /// This is the actual type used by the property handling.
        /// <seealso cref="RealType"/>
        /// </summary>
        public Type EntityType { get; private set; }

        /// <summary>
        /// The actual type of the entity this configuration was built for. In most instances this will be the same as <see cref="EntityType"/>, but this can be a proxy.
        /// </summary>
        public Type RealType { get; private set; }

        /// <summary>
        /// The name of the entity.
        /// </summary>
        public string EntityName { get; private set; }
        
        /// <summary>
        /// The plural name of the entity.
        /// </summary>
        public string EntityPlural { get; private set; }

        /// <summary>
        /// The entity type must carry a DescriptionAttribute, which supplies the plural name.
        /// Without one, First throws and the type cannot be configured.
        /// </summary>
        public EntityConfiguration(Type entityType)
        {
            EntityType = entityType;
            RealType = GetRealType();
            Reflector = ReflectionCache.Get(entityType);
            EntityName = RealType.Name;
            EntityPlural = Reflector.GetAttribute<DescriptionAttribute>().First().Description;
            // Key and ancestor lookups are deferred until first use.
            keyProperties = new Lazy<PropertyInfo[]>(GetKeyProperties);
            ancestors = new Lazy<Dictionary<string, PropertyInfo>>(GetAncestors);
        }

        /// <summary>
        /// Walks up the inheritance chain to the class that derives directly from Entity. This
        /// skips proxy or derived layers, so a proxy of Customer resolves to Customer.
        /// </summary>
        private Type GetRealType()
        {
            Type realType = EntityType;
            while (realType.BaseType != typeof(Entity))
            {
                realType = realType.BaseType;
                if (realType.BaseType == null)
                    throw new TypeAccessException($"Unable to locate actual entity type for '{this.GetType().Name}'");
            }
            return realType;
        }

        private Dictionary<string, PropertyInfo> GetAncestors()
        {
            // Ancestor names are matched case-insensitively. Two AncestorAttributes whose names
            // differ only by case make ToDictionary throw.
            return Reflector.GetAttribute<AncestorAttribute>().ToDictionary(a => a.AncestorName, a => Reflector.GetProperty(a.PropertyName), StringComparer.OrdinalIgnoreCase);
        }

        private PropertyInfo[] GetKeyProperties()
        {
            return Reflector.PublicInstanceProperties.Where(p => p.GetCustomAttribute<KeyAttribute>() != null).ToArray();
        }

        public bool IsNavigationProperty(string name)
        {
            var property = Reflector.GetProperty(name);
            if (property == null)
                throw new MissingMemberException("Unable to find property '" + name + "' on entity '" + EntityName + "'.");
            return property.GetCustomAttribute<ColumnAttribute>() == null;
        }

        public bool IsCore
        {
            get
            {
                return Reflector.GetAttribute<CoreEntityAttribute>().Any();
            }
        }

        /// <summary>
        /// The entity's exact runtime type must equal EntityType. A subclass or proxy instance is
        /// rejected, and so is null.
        /// </summary>
        public string GetKey(Entity entity, bool useSystemObjectsKey = true)
        {
            if (entity?.GetType() != EntityType) throw new ArgumentException("Must be of type " + EntityType.FullName + " not " + ((entity?.GetType()?.FullName) ?? "<null>"));
            if ((SystemObjectsKeyProperty != null) & useSystemObjectsKey)
            {
                // When the system objects key is present and enabled, it alone is the key. A null
                // value gives a null key.
                return SystemObjectsKeyProperty.GetValue(entity)?.ToString();
            }
            else
                return string.Join("", KeyProperties.Select(p => p.GetValue(entity)?.ToString()));
        }

        public static EntityConfiguration Of(Type type)
        {
            // GetOrAdd may run the factory more than once under contention, but only one result is
            // stored and returned.
            return configurations.GetOrAdd(type, t => new EntityConfiguration(t));
        }
    }
}
