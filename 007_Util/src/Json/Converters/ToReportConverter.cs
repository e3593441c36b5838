/*
 * Writes objects whose type implements an interface looked up through Lang._ as flat JSON objects
 * for reports, in one direction only. Every readable public property of the runtime type is
 * visited, and ToReportAttribute may hide it unless a condition lets it through. A value is then
 * written only if it is not a default value type, null or an empty string, using ToJson with the
 * same options.
 */
using System.Reflection;
using System.Text.Json;
using System.Text.Json.Serialization;
using Util.Extensions;
using Util.Json.Attributes;

namespace Util.Json.Converters
{
    public sealed class ToReportConverter : JsonConverterFactory
    {
        public override bool CanConvert(Type typeToConvert) =>
            typeToConvert.GetInterface(Lang._("@e222301650f1bfa6a4")) != null;

        public override JsonConverter CreateConverter(Type typeToConvert, JsonSerializerOptions options) =>
            (JsonConverter)Activator.CreateInstance(
                typeof(ToReportJsonConverter<>).MakeGenericType(typeToConvert));

        // ReSharper disable once ClassNeverInstantiated.Local
        private sealed class ToReportJsonConverter<T> : JsonConverter<T>
            where T: class
        {
            /// <summary>
            /// Reading is not supported, so any attempt to deserialize a matching type throws.
            /// </summary>
            public override T Read(
                ref Utf8JsonReader reader, Type typeToConvert, JsonSerializerOptions options) =>
                throw new NotSupportedException();

            public override void Write(
                Utf8JsonWriter writer, T obj, JsonSerializerOptions options)
            {
                writer.WriteStartObject();

                Type t = obj.GetType();
                foreach (PropertyInfo p in t.GetProperties().Where(q => q.CanRead))
                {
                    ToReportAttribute r = p.GetCustomAttribute<ToReportAttribute>();
                    // A hidden property is still written when its condition passes. Conditional
                    // asks IToReport.ShouldReportProperty, ConditionalMethodName invokes that
                    // public parameterless method, and a hidden property with neither is always
                    // skipped.
                    if (r is { Visible: false })
                    {
                        if (r.Conditional)
                        {
                            // Only an explicit false skips the property; an object that does not
                            // implement IToReport yields null, so the property is written.
                            if ((obj as IToReport)?.ShouldReportProperty(p.Name) == false)
                                continue;
                        }
                        else if (r.ConditionalMethodName != null)
                        {
                            // A missing method or a null result also leaves the property written.
                            if ((bool?)t.GetMethod(r.ConditionalMethodName)?.Invoke(obj, null) == false)
                                continue;
                        }
                        else
                            continue;
                    }

                    object val = p.GetValue(obj);
                    Type valt = val?.GetType();

                    // Boxed values are compared with a fresh default instance, so 0, false and
                    // default structs are skipped. A boxed nullable arrives as its underlying
                    // type, so a nullable holding 0 is skipped too.
                    if (valt?.IsValueType == true)
                    {
                        if (val != null && val.Equals(Activator.CreateInstance(valt)) == false)
                            WritePropValue(writer, options, p, val);
                    }
                    else if (val != null)
                    {
                        // Null references and empty strings are skipped; any other reference
                        // value, including an empty collection, is written.
                        if (val is not string str || str.IsNullOrEmpty() == false)
                            WritePropValue(writer, options, p, val);
                    }
                }

                writer.WriteEndObject();
            }

            /// <summary>
            /// Uses the CLR property name as it stands, with no naming policy, followed by the
            /// value's ToJson text written raw.
            /// </summary>
            internal static void WritePropValue(
                Utf8JsonWriter writer, JsonSerializerOptions opts, PropertyInfo pri, object val)
            {
                if (val != null)
                {
                    writer.WritePropertyName(pri.Name);
                    writer.WriteRawValue(val.ToJson(opts));
                }
                else
                    writer.WriteNull(pri.Name);
            }
        }
    }
}
