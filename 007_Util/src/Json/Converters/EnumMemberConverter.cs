/*
 * Converts any enum to and from JSON. The factory builds a typed EnumMemberJsonConverter for each
 * enum type. That converter writes the string from ToEnumMember, and reads either a string through
 * ToEnum, with the default member as fallback input, or a number.
 */
using System.Text.Json;
using System.Text.Json.Serialization;
using Util.Extensions;

namespace Util.Json.Converters
{
    public class EnumMemberConverter : JsonConverterFactory
    {
        public override bool CanConvert(Type typeToConvert) => typeToConvert.IsEnum;

        public override JsonConverter CreateConverter(Type typeToConvert, JsonSerializerOptions options) =>
            (JsonConverter)Activator.CreateInstance(
                typeof(EnumMemberJsonConverter<>).MakeGenericType([typeToConvert]));

        private sealed class EnumMemberJsonConverter<T0> : JsonConverter<T0> where T0 : struct, Enum
        {
            public override T0 Read(
                ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options)
            {
                T0 result;
                // GetString throws on a number token, so a numeric value falls to the catch and is
                // converted through Enum.ToObject; for example, 3 becomes the member with value 3
                // whatever the enum's underlying type.
                try
                {
                    // auto gen default value
                    string val = reader.GetString();

                    result = default;
                    result = val.ToEnum(result);
                }
                catch
                {
                    result = (T0)Enum.ToObject(typeof(T0), reader.GetInt32());
                }

                return result;
            }

            public override void Write(
                Utf8JsonWriter writer, T0 val, JsonSerializerOptions options) =>
                writer.WriteStringValue(val.ToEnumMember());
        }
    }
}
