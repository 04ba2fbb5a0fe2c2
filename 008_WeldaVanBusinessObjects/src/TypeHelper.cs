using System;
using System.Linq;

namespace WeldaVan.BusinessObjects
{
    public static class TypeHelper
    {
        /// <summary>
        /// Returns the default value for the value type - if the target type is not a value type the return value is 'null'.
        /// </summary>
        /// <param name="t">Type to get the default value for</param>
        /// <returns>The default value</returns>
        public static object GetDefaultValue(Type t)
        {
            if (t.IsValueType)
            {
                return Activator.CreateInstance(t);
            }
            return null;
        }

        /// <summary>
        /// Provides the ability to change a type from one type into another, with special case support for Nullable - returns the underlying object 
        /// of the nullable type as the return is an object.
        /// </summary>
        /// <param name="obj">The object to change</param>
        /// <param name="targetType">The target type.</param>
        /// <returns>The changed value or the original if the target was not of a valid type.</returns>
        public static object ChangeType(object obj, Type targetType)
        {
            // A null obj throws here before any conversion is attempted.
            var objType = obj.GetType();
            if (targetType.IsAssignableFrom(objType))
            {
                return obj;
            }
            if (targetType.IsGenericType && targetType.GetGenericTypeDefinition() == typeof(Nullable<>))
            {
                // Convert.ChangeType cannot target Nullable<T>, so conversion targets T and the
                // boxed T still unboxes into T?.
                targetType = Nullable.GetUnderlyingType(targetType);
            }

            // Throws when no conversion exists, for example string "abc" to int.
            return Convert.ChangeType(obj, targetType);
        }

        /// <summary>
        /// Provides the ability to change a type from one type into another, with special case support for Nullable - returns the underlying object 
        /// of the nullable type. A null object gives default(TResult).
        /// </summary>
        /// <typeparam name="TResult">The target type</typeparam>
        /// <param name="obj">The object to change</param>
        /// <returns>The changed value or the original if the target was not of a valid type.</returns>
        public static TResult ChangeType<TResult>(object obj)
        {
            if (obj == null)
                return default(TResult);
            return (TResult)ChangeType(obj, typeof(TResult));
        }
    }
}
