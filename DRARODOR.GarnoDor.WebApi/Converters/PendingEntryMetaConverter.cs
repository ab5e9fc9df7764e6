/*
 * Serializes PendingEntryMeta types property by property through reflection, with one generic
 * converter per concrete type. The static props array, built once per type, drives both
 * directions: Read matches JSON names against it and assigns through the setters, and Write walks
 * it and filters by the SetProperties bag.
 */
using DRARODOR.GarnoDor.WebApi.Models.Archive;
using System;
using System.Linq;
using System.Reflection;
using System.Text.Json;
using System.Text.Json.Serialization;

namespace DRARODOR.GarnoDor.WebApi.Converters
{
    /// <summary>
    /// (De)serializes PendingEntryMeta and its subclasses. The meta properties (kept in the
    /// ModelProxyBase bag) are written only when they were set; other properties always. Reading sets
    /// exactly the properties the JSON holds.
    /// </summary>
    public class PendingEntryMetaConverter : JsonConverterFactory
    {
        public override bool CanConvert(Type typeToConvert) => typeof(PendingEntryMeta).IsAssignableFrom(typeToConvert);

        public override JsonConverter CreateConverter(Type typeToConvert, JsonSerializerOptions options)
            => (JsonConverter)Activator.CreateInstance(typeof(MetaConverter<>).MakeGenericType(typeToConvert))!;

        /// <summary>
        /// Because of the new() constraint, MakeGenericType fails for a type without a public
        /// parameterless constructor.
        /// </summary>
        private class MetaConverter<T> : JsonConverter<T> where T : PendingEntryMeta, new()
        {
            private static readonly PropertyInfo[] props = typeof(T).GetProperties(BindingFlags.Public | BindingFlags.Instance)
                .Where(p => p.CanRead && p.CanWrite && p.GetIndexParameters().Length == 0).ToArray();

            public override T Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
            {
                if (reader.TokenType != JsonTokenType.StartObject)
                {
                    throw new JsonException("A pending entry must be an object.");
                }
                var res = new T();
                // The loop stops on EndObject, which leaves the reader where the serializer
                // expects a converter to finish.
                while (reader.Read() && reader.TokenType == JsonTokenType.PropertyName)
                {
                    var name = reader.GetString();
                    reader.Read();
                    // Names are compared with the CLR property name ignoring case, so camelCase
                    // JSON matches without the naming policy; if a name repeats, the last value
                    // wins.
                    var prop = props.FirstOrDefault(p => string.Equals(p.Name, name, StringComparison.OrdinalIgnoreCase));
                    if (prop is null)
                    {
                        reader.Skip();
                        continue;
                    }
                    // For bag-backed properties, the setter is what records the key, so a property
                    // that is present in the JSON as null still counts as set.
                    prop.SetValue(res, JsonSerializer.Deserialize(ref reader, prop.PropertyType, options));
                }
                return res;
            }

            public override void Write(Utf8JsonWriter writer, T value, JsonSerializerOptions options)
            {
                writer.WriteStartObject();
                foreach (var prop in props)
                {
                    // Only properties declared on PendingEntryMeta itself are filtered. The lookup
                    // uses prop.Name, so it depends on the bag key being the property name.
                    if (prop.DeclaringType == typeof(PendingEntryMeta) && !value.SetProperties.ContainsKey(prop.Name))
                    {
                        continue;
                    }
                    writer.WritePropertyName(options.PropertyNamingPolicy?.ConvertName(prop.Name) ?? prop.Name);
                    JsonSerializer.Serialize(writer, prop.GetValue(value), prop.PropertyType, options);
                }
                writer.WriteEndObject();
            }
        }
    }
}
