using System.Data.Common;

namespace WeldaVan.BusinessObjects.Extensions
{
    public static class DbParameterCollectionExtensions
    {
        /// <summary>
        /// Adds a positional parameter to a command of any ADO.NET provider, as the providers'
        /// own AddWithValue does. The name is only a label where parameters are "?" markers.
        /// </summary>
        public static DbParameter AddWithValue(this DbParameterCollection parameters, string parameterName, object value)
        {
            var method = parameters.GetType().GetMethod("AddWithValue", new[] { typeof(string), typeof(object) });
            return (DbParameter)method.Invoke(parameters, new[] { parameterName, value });
        }
    }
}
