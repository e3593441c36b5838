/*
 * Serializes dictionaries with any key type in one of two JSON shapes and reads both shapes back.
 * The factory accepts generic types that implement an interface looked up through Lang._. For each
 * one it builds a DictionaryConverter closed over the type's first two generic arguments and
 * passes it the current options. The converter resolves the converters for object, the key type
 * and the value type once. Write uses a JSON object when keys are value types, enums or strings,
 * and otherwise an array of key/value objects. Read accepts either shape.
 */
using System.Collections;
using System.Reflection;
using System.Text.Json;
using System.Text.Json.Serialization;
using Util.Extensions;

namespace Util.Json.Converters
{
    public class DictionaryConverterFactory : JsonConverterFactory
    {
        /// <summary>
        /// Both checks are needed: the interface is found by a name from Lang._, and
        /// CreateConverter then relies on the type having generic arguments.
        /// </summary>
        public override bool CanConvert(Type typeToConvert) =>
            typeToConvert.IsGenericType &&
            typeToConvert.GetInterface(Lang._("@7cadf9fc59ed93188f")) != null;

        public override JsonConverter CreateConverter(Type type, JsonSerializerOptions options)
        {
            // The first two generic arguments become the key and value types, so a matching type
            // needs at least two; a Dictionary<int, string> yields DictionaryConverter<int,
            // string>.
            Type keyType = type.GetGenericArguments()[0];
            Type valueType = type.GetGenericArguments()[1];

            // The options instance goes to the primary constructor, whose field initializers
            // resolve the element converters from it once per converter.
            return (JsonConverter)Activator.CreateInstance(
                typeof(DictionaryConverter<,>).MakeGenericType(keyType, valueType),
                BindingFlags.Instance | BindingFlags.Public,
                null,
                // ReSharper disable once CoVariantArrayConversion
                [options],
                null);
        }

        /// <summary>
        /// T0 is the key type and T1 the value type; as the names stand, valueConverter handles
        /// keys and refConverter handles values.
        /// </summary>
        private sealed class DictionaryConverter<T0, T1>(JsonSerializerOptions options)
            : JsonConverter<IDictionary>
        {
            private readonly Type _objectType = typeof(object);
            private readonly Type _stringyType = typeof(T0);
            private readonly Type _valueType = typeof(T1);

            private readonly JsonConverter<object> defConverter =
                (JsonConverter<object>)options.GetConverter(typeof(object));
            private readonly JsonConverter<T0> valueConverter =
                (JsonConverter<T0>)options.GetConverter(typeof(T0));
            private readonly JsonConverter<T1> refConverter =
                (JsonConverter<T1>)options.GetConverter(typeof(T1));
            /// <summary>
            /// Keys that are value types, enums or strings are written as JSON property names; any
            /// other key type makes Write use the array shape.
            /// </summary>
            private readonly bool stringy =
                typeof(T0).IsValueType || typeof(T0).IsEnum || typeof(T0) == typeof(string);
            /// <summary>
            /// Values of these kinds go through refConverter in WriteValue; all others are
            /// serialized with ToJson.
            /// </summary>
            private readonly bool refValue =
                typeof(T1).IsValueType || typeof(T1).IsEnum || typeof(T1) == typeof(string);

            public override IDictionary Read(
                // ReSharper disable once RedundantAssignment
                ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions opts)
            {
                // typeToConvert needs a public parameterless constructor, and the instance must
                // implement IDictionary or the cast throws.
                IDictionary data = (IDictionary)Activator.CreateInstance(typeToConvert);

                switch (reader.TokenType)
                {
                    // In the array shape, each element's StartObject and EndObject tokens fall
                    // through the inner switch. Only property names inside the elements are acted
                    // on, and EndArray ends the dictionary.
                    case JsonTokenType.StartArray:
                        while (reader.Read())
                        {
                            switch (reader.TokenType)
                            {
                                case JsonTokenType.EndArray:
                                    return data;
                                case JsonTokenType.PropertyName:
                                    // A property named by the key marker from Lang._ starts an
                                    // explicit key/value pair; any other property name is itself
                                    // used as the key.
                                    if (reader.GetString()
                                        .EqualsSimple(Lang._("@f22a57e0a3b7a1b50b")))
                                        ReadKeyValue(ref reader, data, opts);
                                    else
                                        ReadKeyObjectValue(ref reader, data, typeToConvert, opts);

                                    break;
                            }
                        }

                        break;
                    // The object shape is handled the same way, with EndObject ending the
                    // dictionary. Nested object values are consumed whole by defConverter, so the
                    // EndObject seen here is the dictionary's own.
                    case JsonTokenType.StartObject:
                        while (reader.Read())
                        {
                            switch (reader.TokenType)
                            {
                                case JsonTokenType.EndObject:
                                    return data;
                                case JsonTokenType.PropertyName:
                                    if (reader.GetString()
                                        .EqualsSimple(Lang._("@f22a57e0a3b7a1b50b")))
                                        ReadKeyValue(ref reader, data, opts);
                                    else
                                        ReadKeyObjectValue(ref reader, data, typeToConvert, opts);

                                    break;
                            }
                        }

                        break;
                }

                // This is reached only when input ends without a closing token or starts with some
                // other token, and it returns whatever was added, possibly an empty dictionary.
                return data;
            }

            /// <summary>
            /// Expects the reader on the key marker name. The first Read moves to the key value;
            /// the second moves to the next property name, which must be the value marker from
            /// Lang._ for the value to be read.
            /// </summary>
            private void ReadKeyValue(
                ref Utf8JsonReader reader, IDictionary data, JsonSerializerOptions opts)
            {
                reader.Read();
                object key = valueConverter.Read(ref reader, _stringyType, opts);

                reader.Read();
                if (reader.TokenType == JsonTokenType.PropertyName &&
                    reader.GetString().EqualsSimple(Lang._("@bc77ca9d4de44097d1")))
                    try
                    {
                        // If reading the value or adding it fails, for example on a duplicate key,
                        // the exception is swallowed and the pair is dropped.
                        reader.Read();
                        object value = refConverter.Read(ref reader, _valueType, opts);
                        data.Add(key, value);
                    }
                    catch
                    {
                        /* ignored */
                    }
            }

            /// <summary>
            /// Uses the property name itself as a string key for object values, read as object by
            /// defConverter, and array values, read recursively as a nested dictionary of the same
            /// type. String, number and boolean values are read by refConverter under the key read
            /// from the property name by valueConverter; any other value token adds nothing.
            /// </summary>
            private void ReadKeyObjectValue(
                ref Utf8JsonReader reader, IDictionary data, Type typeToConvert, JsonSerializerOptions opts)
            {
                string key = reader.GetString();
                Utf8JsonReader keyReader = reader;

                reader.Read();
                switch (reader.TokenType)
                {
                    case JsonTokenType.StartObject:
                        object val1 = defConverter.Read(ref reader, _objectType, opts);
                        data.Add(key, val1);
                        break;
                    case JsonTokenType.StartArray:
                        IDictionary val2 = Read(ref reader, typeToConvert, opts);
                        data.Add(key, val2);
                        break;
                    case JsonTokenType.String:
                    case JsonTokenType.Number:
                    case JsonTokenType.True:
                    case JsonTokenType.False:
                        T0 key3 = valueConverter.ReadAsPropertyName(ref keyReader, _stringyType, opts);
                        T1 val3 = refConverter.Read(ref reader, _valueType, opts);
                        data.Add(key3, val3);
                        break;
                }
            }

            public override void Write(
                Utf8JsonWriter writer, IDictionary data, JsonSerializerOptions opts)
            {
                // An empty dictionary is always written as [], whatever the key type, so Read has
                // to accept the array shape even for string keys.
                if (data.Count == 0)
                {
                    writer.WriteStartArray();
                    writer.WriteEndArray();
                    return;
                }

                (PropertyInfo, PropertyInfo) extr = ExtractKeyValue(data);

                // Keys and values come from the two properties found by ExtractKeyValue and are
                // walked in parallel. This relies on both collections enumerating in the same
                // order, as Dictionary<,> does.
                IEnumerable keys = (IEnumerable)extr.Item1.GetValue(data, null);
                IEnumerator vals = ((IEnumerable)extr.Item2.GetValue(data, null)).GetEnumerator();

                // Example: {1:"a", 2:null} with int keys becomes {"1":"a","2":null}. The null
                // entry is named by ToString rather than by the key converter.
                if (stringy)
                {
                    writer.WriteStartObject();

                    foreach (T0 t0 in keys)
                    {
                        vals.MoveNext();
                        object value = vals.Current;
                        
                        if (value != null)
                        {
                            valueConverter.WriteAsPropertyName(writer, t0, opts);
                            WriteValue(value, writer, opts);
                        }
                        else
                        {
                            writer.WriteNull(t0.ToString());
                        }
                    }

                    writer.WriteEndObject();
                }
                else
                {
                    // Non-stringy keys produce an array of objects, each holding the key-marker
                    // and value-marker properties named through Lang._, which is the layout
                    // ReadKeyValue expects.
                    writer.WriteStartArray();

                    foreach (T0 t0 in keys)
                    {
                        vals.MoveNext();
                        writer.WriteStartObject();
                        writer.WritePropertyName(Lang._("@f22a57e0a3b7a1b50b"));
                        valueConverter.Write(writer, t0, opts);

                        writer.WritePropertyName(Lang._("@bc77ca9d4de44097d1"));
                        WriteValue(vals.Current, writer, opts);

                        writer.WriteEndObject();
                    }

                    writer.WriteEndArray();
                }

                (vals as IDisposable)?.Dispose();
            }

            /// <summary>
            /// Finds the key and value collection properties by names from Lang._ on the runtime
            /// type, and throws InvalidOperationException if either is missing.
            /// </summary>
            internal static (PropertyInfo, PropertyInfo) ExtractKeyValue(object data)
            {
                Type type = data.GetType();

                PropertyInfo keyProp = type.GetProperty(Lang._("@ce8e08b74e457b97de"));
                if (keyProp == null)
                    throw new InvalidOperationException(
                        $"Object type {data.GetType().Name} does not implement {typeof(IDictionary<T0, T1>).Name}");

                PropertyInfo valProp = type.GetProperty(Lang._("@2e8511c3b69c981d5d"));
                if (valProp == null)
                    throw new InvalidOperationException(
                        $"Object type {data.GetType().Name} does not implement {typeof(IDictionary<T0, T1>).Name}");

                return (keyProp, valProp);
            }

            /// <summary>
            /// Null writes a JSON null, and strings are written directly before the refValue check,
            /// so a string value never reaches either converter.
            /// </summary>
            private void WriteValue(object value, Utf8JsonWriter writer, JsonSerializerOptions opts)
            {
                if (value == null)
                {
                    writer.WriteNullValue();
                    return;
                }
                
                if (value is string str)
                {
                    writer.WriteStringValue(str);
                    return;
                }

                if (refValue)
                    refConverter.Write(writer, (T1)value, opts);
                else
                    writer.WriteRawValue(value.ToJson(opts));
            }
        }
    }
}
