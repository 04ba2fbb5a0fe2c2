using System;
using System.Data;
using System.Linq;

namespace WeldaVan.BusinessObjects.Extensions
{
    public static class IDataReaderExtensions
    {
        /// <summary>
        /// Gets a value from the reader, while correctly handling <c>null</c> and <c>DBNull</c>.
        /// </summary>
        /// <typeparam name="TValue">The type to return the value as.</typeparam>
        /// <param name="name">The column name to get the value from.</param>
        /// <returns>The value, or default(TValue) if the value was DBNull.</returns>
        public static TValue GetValue<TValue>(this IDataReader reader, string name)
        {
            // Throws if the column name is not in the result set.
            var value = reader[name];
            if (Convert.IsDBNull(value))
            {
                return default(TValue);
            }
            else
            {
                // Convert.ChangeType cannot target Nullable<T>, so nullable TValue is converted
                // to its underlying type.
                return (TValue)Convert.ChangeType(value, Nullable.GetUnderlyingType(typeof(TValue)) ?? typeof(TValue));
            }
        }
    }
}
