/*
 * Resolves field names to column names through a dictionary built from one string, looking keys up
 * after trimming and lowercasing them.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Meta;
using Util.Extensions;

public sealed class CaseInsensitiveMap {
    private readonly Dictionary<string, string> _map;
    public CaseInsensitiveMap(string? value) => _map = Helper.ToInvariantDictionary(value, true);

    /// <summary>
    /// On a miss or an empty name it returns false and hands fieldName back unchanged.
    /// </summary>
    public bool TryResolve(string fieldName, [NotNullWhen(true)] out string columnName) {
        bool result = false;
        columnName = fieldName;
        if (fieldName.HasContent() && _map.TryGetValue(fieldName.Trim().ToLowerInvariant(), out string foundColumnName)) {
            columnName = foundColumnName;
            result = true;
        }

        return result;
    }
}
