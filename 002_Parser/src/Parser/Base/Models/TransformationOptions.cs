/*
 * Options passed to code transformation: an optional binder, a map redirecting old names to new
 * ones, schema-mapping and source-lookup callbacks, and switches for sequence limits, statement
 * insertion, dynamic SQL and collation.
 */
using System.Collections.Concurrent;
using Meta;
using Parser.Base.Binding;
using Parser.Base.Interfaces;

namespace Parser.Base.Models;

/// <summary>
/// A null RedirectionMap is replaced by an empty dictionary, so the property is never null.
/// </summary>
public record TransformationOptions(
    IBinder? Binder = null,
    ConcurrentDictionary<FullyQualifiedName, FullyQualifiedName>? RedirectionMap = null,
    Func<FullyQualifiedName, FullyQualifiedName> GetSchemaMappedName = null!,
    MappingRules? MappingRules = null,
    Func<FullyQualifiedName, string> GetObjectSource = null!,
    bool HasSequenceLimitations = false,
    bool InsertNewStatements = true,
    string DefaultSchema = "",
    bool RealTimeDynamicSql = false,
    bool CaseInsensitiveStringCollation = false)
{
    /// <summary>
    /// Redeclared with a setter, so the binder can be replaced after the record is built.
    /// </summary>
    public IBinder? Binder { get; set; } = Binder;

    /// <summary>
    /// Maps old names to new names (schema transfers)
    /// </summary>
    public ConcurrentDictionary<FullyQualifiedName, FullyQualifiedName> RedirectionMap { get; init; } =
        RedirectionMap ?? [];
}
