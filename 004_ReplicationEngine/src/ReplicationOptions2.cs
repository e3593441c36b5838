/*
 * Two records hold a run's settings and one column pairing, and both compare by value.
 */
using System.Collections.Concurrent;
using System.Runtime.CompilerServices;


/// <summary>
/// Databases, IsPaused and Priority have setters, so they can change after construction, while
/// other members cannot.
/// </summary>
public sealed record ReplicationOptions2
{
    public Util.AppName Application { get; init; }
    public string Label { get; init; }
    public int RetryCount { get; init; }
    public bool IsEnabled { get; init; }
    public bool IsReadOnly { get; init; }
    public bool IsIncremental { get; init; }
    public bool IsCompressed { get; init; }
    public bool IsVerbose { get; init; }
    public NameOptions Filter { get; init; }
    public ReplicationEngine.TableSelection TableSelection { get; init; }
    /// <summary>
    /// Record equality compares this array by reference, not by its contents.
    /// </summary>
    public Meta.QualifiedName[] QualifiedNames { get; init; }
    /// <summary>
    /// False when QualifiedNames is null or empty.
    /// </summary>
    public bool HasQualifiedNames => QualifiedNames is { Length: > 0 };
    public Meta.Interfaces.IDatabase[] Databases { get; set; }
    public bool IsLocked { get; init; }
    public bool IsPaused { get; set; }
    public int Priority { get; set; }
    // The settings that Program gives and the loader reads and that had no member.
    public int PageSize { get; init; }
    public bool IsInteractive { get; init; }
    public bool IncludeSchemaModification { get; init; }
    public bool UseTimestampForTmpTables { get; init; }
    public bool IsMetadataPreloaded { get; init; }
    public bool TruncateBeforeLoad { get; init; }
    public bool HasTargetEngine { get; init; }
    public bool WideInformationSchema { get; init; }
}

/// <summary>
/// Each member is set through the constructor in this order.
/// </summary>
internal sealed record ColumnMapping(
    MetaAdapter.Base.Model.QualifiedNameModel SourceTable,
    string SourceColumn,
    Meta.ColumnType SourceType,
    MetaAdapter.Base.Model.QualifiedNameModel TargetTable,
    string TargetColumn,
    Meta.ColumnType TargetType,
    string Alias);
