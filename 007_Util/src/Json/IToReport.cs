/*
 * Gives implementing types default members that produce a report string and a flat string
 * dictionary parsed from that report. The report uses options that combine ToJsonResolver with the
 * enum, dictionary and report converters. As default interface members, they are reachable only
 * through an IToReport reference.
 */
using System.Text.Json;

using System.Text.Json.Serialization;

using Util.Extensions;
using Util.Json.Converters;
using Util.Json.Resolvers;

namespace Util.Json
{
    public interface IToReport
    {
        /// <summary>
        /// Unlike JsonHelper's options, these include read-only properties, skip default values and
        /// escape characters only minimally.
        /// </summary>
        private static readonly JsonSerializerOptions _jsonOptions = new()
        {
            WriteIndented = false,
            AllowTrailingCommas = true,
            PropertyNamingPolicy = null,
            PropertyNameCaseInsensitive = true,
            IgnoreReadOnlyProperties = false,
            UnmappedMemberHandling = JsonUnmappedMemberHandling.Skip,
            DefaultIgnoreCondition = JsonIgnoreCondition.WhenWritingDefault,
            PreferredObjectCreationHandling = JsonObjectCreationHandling.Replace,
            ReferenceHandler = ReferenceHandler.IgnoreCycles,
            Encoder = System.Text.Encodings.Web.JavaScriptEncoder.UnsafeRelaxedJsonEscaping,
            TypeInfoResolver = new ToJsonResolver(),
            Converters =
            {
                new EnumMemberConverter()
                ,new DictionaryConverterFactory()
                ,new ToReportConverter()
            }
        };

        static JsonSerializerOptions JsonOptions => _jsonOptions;

        /// <summary>
        /// Returning true lets every Conditional property through unless an implementer overrides
        /// it.
        /// </summary>
        bool ShouldReportProperty(string propertyName) => true;

        string ToReport() => this.ToJson(JsonOptions);

        Dictionary<string, string> ToReportDictionary()
        {
            Dictionary<string, string> data = [ ];

            using JsonDocument doc = JsonDocument.Parse(ToReport());
            JsonElement root = doc.RootElement;

            foreach (JsonProperty property in root.EnumerateObject())
            {
                // String values are unwrapped, nulls stay null and other kinds keep their JSON
                // text; {"A":"x","B":5,"C":[1]} gives A=x, B=5 and C=[1]. The root must be an
                // object, which the report converter writes.
                data[property.Name] = property.Value.ValueKind switch
                {
                    JsonValueKind.String => property.Value.GetString(),
                    JsonValueKind.Null   => null,
                    _                    => property.Value.ToString()
                };
            }

            return data;
        }
    }
}
