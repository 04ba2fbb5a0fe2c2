/*
 * Json.NET converter that builds Dictionary<string, object> wherever the target type is object or
 * a string-object dictionary, so nested JSON objects read into untyped slots also become
 * dictionaries instead of the serializer's own object types.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Newtonsoft.Json.Converters;
using Newtonsoft.Json;

namespace WeldaVan.BusinessObjects.Data
{
    /// <remarks>
    /// See http://stackoverflow.com/questions/2716900/convert-json-to-object-in-c-sharp
    /// This class is required to aid in the conversion from a JSON object to a Dictionary Object.
    /// </remarks>
    class JsonDictionaryConverter : CustomCreationConverter<IDictionary<string, object>>
    {
        public override IDictionary<string, object> Create(Type objectType)
        {
            return new Dictionary<string, object>();
        }

        public override bool CanConvert(Type objectType)
        {
            // Also claiming plain object is what lets untyped values reach this converter, not
            // only declared dictionaries.
            return objectType == typeof(object) || base.CanConvert(objectType);
        }

        public override object ReadJson(JsonReader reader, Type objectType, object existingValue, JsonSerializer serializer)
        {
            // Only object starts and nulls go through the dictionary creation path; arrays and
            // primitive tokens are handed back to the serializer.
            if (reader.TokenType == JsonToken.StartObject || reader.TokenType == JsonToken.Null)
                return base.ReadJson(reader, objectType, existingValue, serializer);
            return serializer.Deserialize(reader);
        }
    }
}
