using System;
using System.Collections.Generic;
using System.Linq;

namespace WeldaVan.BusinessObjects.Data
{
    /// <remarks>
    /// This rather convoluted setup allows us to use the logic attribute system and not have to spend time infecting the Entity
    /// with logic knowledge, leaving Entity as a light-weight navigational package.
    /// Proxies are contrary to this per the use-case.
    /// It could just as easily be on Entity, but in keeping with styles and best practices...
    /// </remarks>
    public class DynamicObject
    {
        private ReflectionCache reflector;
        private object target;

        /// <summary>
        /// Setting Target also resolves TargetType and the cached reflection data, so the three
        /// always describe the same object. A null value throws here, because GetType is called on
        /// it.
        /// </summary>
        public object Target
        {
            get { return target; }
            set
            {
                target = value;
                TargetType = target.GetType();
                reflector = ReflectionCache.Get(TargetType);
            }
        }

        public Type TargetType { get; private set; }

        public DynamicObject(object target)
        {
            Target = target;
        }

        /// <summary>
        /// Lets a derived type create the wrapper before it has a target. Target must be assigned
        /// before Get, Set, TryGet or TrySet are used.
        /// </summary>
        internal DynamicObject() { }

        /// <summary>
        /// Entities come back as WrappedEntity so callers can reach their logic providers. Any
        /// enumerable of entities becomes a lazy sequence of wrapped entities. Strings, value types
        /// and other enumerables, such as a list of strings or numbers, pass through unchanged.
        /// </summary>
        private object WrapIfRequired(object obj)
        {
            // A null property value is returned as null, so Get and TryGet can read a property
            // whose value is null.
            if (obj == null)
                return null;
            Type type = obj.GetType();
            if (!type.IsValueType && (obj is string) == false)
            {
                if (typeof(IEnumerable<Entity>).IsAssignableFrom(type))
                    obj = (obj as System.Collections.IEnumerable).OfType<Entity>().Select(o => WrapIfRequired(o));
                else if (typeof(Entity).IsAssignableFrom(type))
                    obj = new WrappedEntity(obj as Entity);
            }
            return obj;
        }

        public TValue Get<TValue>(string propertyName)
        {
            // An unknown property name gives a null PropertyInfo and throws. Use TryGet when the
            // name may not exist.
            return TypeHelper.ChangeType<TValue>(WrapIfRequired(reflector.GetProperty(propertyName).GetValue(Target)));
        }

        public void Set<TValue>(string propertyName, TValue value)
        {
            var propertyInfo = reflector.GetProperty(propertyName);
            // The value is converted to the property's declared type first, so a caller may pass,
            // for example, a string for a numeric property.
            propertyInfo.SetValue(Target, TypeHelper.ChangeType(value, propertyInfo.PropertyType));
        }

        /// <summary>
        /// Returns false only when the property does not exist. A conversion failure still throws.
        /// </summary>
        public bool TryGet<TValue>(string propertyName, out TValue result)
        {
            var propertyInfo = reflector.GetProperty(propertyName);
            if (propertyInfo != null)
            {
                result = TypeHelper.ChangeType<TValue>(WrapIfRequired(propertyInfo.GetValue(Target)));
                return true;
            }
            else
            {
                result = default(TValue);
                return false;
            }
        }

        /// <summary>
        /// Returns false only when the property does not exist. A conversion failure or a setter
        /// exception still propagates.
        /// </summary>
        public bool TrySet<TValue>(string propertyName, TValue value)
        {
            var propertyInfo = reflector.GetProperty(propertyName);
            if (propertyInfo != null)
            {
                propertyInfo.SetValue(Target, TypeHelper.ChangeType(value, propertyInfo.PropertyType));
                return true;
            }
            return false;
        }
    }
}
