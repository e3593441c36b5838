/*
 * Holds two shared option sets for general serialization. Both skip unknown members on read, match
 * names case-insensitively without renaming, ignore cycles and omit read-only properties. Both
 * apply ToJsonResolver with the enum and dictionary converters, and neither includes
 * ToReportConverter.
 */
using System;
using System.Linq;
using System.Text.Json;
using System.Text.Json.Serialization;
using Util.Json.Converters;
using Util.Json.Resolvers;

namespace Util.Json
{
    public static class JsonHelper
    {
        public static readonly JsonSerializerOptions OptionsDefault = new()
        {
            WriteIndented = false,
            AllowTrailingCommas = true,
            PropertyNamingPolicy = null,
            PropertyNameCaseInsensitive = true,
            PreferredObjectCreationHandling = JsonObjectCreationHandling.Replace,
            ReferenceHandler = ReferenceHandler.IgnoreCycles,
            UnmappedMemberHandling = JsonUnmappedMemberHandling.Skip,
            IgnoreReadOnlyProperties = true,
            TypeInfoResolver = new ToJsonResolver(),
            Converters =
            {
                new EnumMemberConverter(),
                new DictionaryConverterFactory()
            }
        };

        /// <summary>
        /// Matches OptionsDefault in every setting except WriteIndented, so indented and compact
        /// output differ only in whitespace; changes to one set must be mirrored in the other.
        /// </summary>
        public static readonly JsonSerializerOptions OptionsIndented = new()
        {
            WriteIndented = true,
            AllowTrailingCommas = true,
            PropertyNamingPolicy = null,
            PropertyNameCaseInsensitive = true,
            PreferredObjectCreationHandling = JsonObjectCreationHandling.Replace,
            ReferenceHandler = ReferenceHandler.IgnoreCycles,
            UnmappedMemberHandling = JsonUnmappedMemberHandling.Skip,
            IgnoreReadOnlyProperties = true,
            TypeInfoResolver = new ToJsonResolver(),
            Converters =
            {
                new EnumMemberConverter(),
                new DictionaryConverterFactory()
            }
        };
    }
}
