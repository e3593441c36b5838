/*
 * A string dictionary of settings whose getters convert the stored text to an int, a nullable int
 * or a string.
 */
using System.Diagnostics.CodeAnalysis;
using Util.Extensions;

namespace Util.Extended;

public class ExtendedProperties : Dictionary<string, string>
{
    public int GetInt(string propertyName)
    {
        // The indexer throws for an absent key, so this null check covers only a key stored with a
        // null value, which is returned as 0.
        var value = this[propertyName];

        if (value is null)
        {
            return 0;
        }

        return value.ToInteger();
    }

    public int? GetIntNullable(string propertyName)
    {
        return this[propertyName].ToNullableInteger();
    }

    public string GetString(string propertyName)
    {
        return this[propertyName] ?? string.Empty;
    }

    public string? GetStringNullable(string propertyName)
    {
        return this[propertyName].ToNullableString();
    }

}
