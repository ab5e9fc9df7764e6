/*
 * Lets System.Text.Json handle any enum type through one generic converter per type, built by
 * reflection in CreateConverter. Both directions go through CharEnumHelper, so the JSON form
 * follows the EnumMember codes.
 */
using DRARODOR.Common.Mappings;
using System;
using System.Text.Json;
using System.Text.Json.Serialization;

namespace DRARODOR.GarnoDor.WebApi.Converters
{
    /// <summary>
    /// Writes enums as their codes (CharEnumHelper, a number where a member has no code) and reads
    /// codes, member names and numbers.
    /// </summary>
    public class JsonEnumMapConverter : JsonConverterFactory
    {
        public override bool CanConvert(Type typeToConvert) => typeToConvert.IsEnum;

        public override JsonConverter CreateConverter(Type typeToConvert, JsonSerializerOptions options)
            => (JsonConverter)Activator.CreateInstance(typeof(EnumConverter<>).MakeGenericType(typeToConvert))!;

        private class EnumConverter<T> : JsonConverter<T> where T : struct, Enum
        {
            public override T Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
            {
                // A JSON number is converted directly without looking up a code, so a value with
                // no defined member is accepted as well.
                if (reader.TokenType == JsonTokenType.Number)
                {
                    return (T)Enum.ToObject(typeof(T), reader.GetInt64());
                }
                // A token that is neither a number nor a string gives a null code, which
                // TryFromValue rejects, so it ends in the JsonException with an empty quote.
                var code = reader.TokenType == JsonTokenType.String ? reader.GetString() : null;
                if (CharEnumHelper.TryFromValue(typeof(T), code, out var res))
                {
                    return (T)res;
                }
                throw new JsonException($"'{code}' is no value of {typeof(T).Name}.");
            }

            public override void Write(Utf8JsonWriter writer, T value, JsonSerializerOptions options)
            {
                var code = CharEnumHelper.Format(value, EnumValueFormat.Short);
                // A Short format that parses as a number means no code was found, e.g.
                // PersonType.Customer is written as "K" but PersonType.Unknown as the number 0.
                if (long.TryParse(code, out var number))
                {
                    writer.WriteNumberValue(number);
                }
                else
                {
                    writer.WriteStringValue(code);
                }
            }
        }
    }
}
