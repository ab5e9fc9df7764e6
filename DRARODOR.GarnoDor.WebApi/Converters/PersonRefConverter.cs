/*
 * Converts IPersonRef values both ways. On read, it picks PersonRef or ContactRef by whether a
 * contact code is present; on write, it emits the object form with member names passed through the
 * options' naming policy. The string form is parsed by PersonRef.TryParse with the invariant
 * culture.
 */
using DRARODOR.GarnoDor.WebApi.Models.Master;
using System;
using System.Globalization;
using System.Text.Json;
using System.Text.Json.Serialization;

namespace DRARODOR.GarnoDor.WebApi.Converters
{
    /// <summary>
    /// Reads an IPersonRef from a reference string ("K-42") or from an object
    /// {personType, personCode[, contactCode]}; with a contact code it becomes a ContactRef.
    /// Writes the object form.
    /// </summary>
    public class PersonRefConverter : JsonConverter<IPersonRef>
    {
        public override IPersonRef? Read(ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
        {
            switch (reader.TokenType)
            {
                case JsonTokenType.Null:
                    return null;
                case JsonTokenType.String:
                    var raw = reader.GetString();
                    if (PersonRef.TryParse(raw!, CultureInfo.InvariantCulture, out var pRef))
                    {
                        return pRef;
                    }
                    throw new JsonException($"'{raw}' is no person reference.");
                case JsonTokenType.StartObject:
                    // Defaults for missing members: an empty object {} yields a PersonRef with
                    // type Unknown and code 0.
                    var type = PersonType.Unknown;
                    int personCode = 0;
                    int? contactCode = null;
                    // Member names match ignoring case, and a repeated member overwrites the
                    // earlier one. The loop ends on EndObject, as a converter must.
                    while (reader.Read() && reader.TokenType == JsonTokenType.PropertyName)
                    {
                        var name = reader.GetString();
                        reader.Read();
                        // personType is read through the serializer with these options, so the
                        // enum converter they carry decides which codes are valid. Both code
                        // members use GetInt32, so a string or null token there throws.
                        if (string.Equals(name, "personType", StringComparison.OrdinalIgnoreCase))
                            type = JsonSerializer.Deserialize<PersonType>(ref reader, options);
                        else if (string.Equals(name, "personCode", StringComparison.OrdinalIgnoreCase))
                            personCode = reader.GetInt32();
                        else if (string.Equals(name, "contactCode", StringComparison.OrdinalIgnoreCase))
                            contactCode = reader.GetInt32();
                        else
                            reader.Skip();
                    }
                    // The presence of contactCode alone decides the type: where "K" reads as
                    // Customer, {"personType":"K","personCode":42,"contactCode":3} gives
                    // ContactRef(Customer, 42, 3).
                    return contactCode.HasValue ? new ContactRef(type, personCode, contactCode.Value) : new PersonRef(type, personCode);
                default:
                    throw new JsonException("A person reference must be a string or an object.");
            }
        }

        public override void Write(Utf8JsonWriter writer, IPersonRef value, JsonSerializerOptions options)
        {
            writer.WriteStartObject();
            // With a camelCase policy, ContactRef(Customer, 42, 3) is written as
            // {"personType":…,"personCode":42,"contactCode":3}, which the object branch of Read
            // turns back into a ContactRef.
            writer.WritePropertyName(options.PropertyNamingPolicy?.ConvertName("PersonType") ?? "PersonType");
            JsonSerializer.Serialize(writer, value.PersonType, options);
            writer.WriteNumber(options.PropertyNamingPolicy?.ConvertName("PersonCode") ?? "PersonCode", value.PersonCode);
            if (value is IContactRef cRef)
            {
                writer.WriteNumber(options.PropertyNamingPolicy?.ConvertName("ContactCode") ?? "ContactCode", cRef.ContactCode);
            }
            writer.WriteEndObject();
        }
    }
}
