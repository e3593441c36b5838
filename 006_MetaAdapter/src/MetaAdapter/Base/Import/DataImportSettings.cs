/*
 * Carries the settings for importing one table's data from a source into a target. Required
 * members must be given in the object initializer and cannot change afterwards. SqlScripts,
 * IsIngestionPerSlice and FileName stay settable later and default to an empty array, false and
 * null.
 */
using Meta;
using MetaAdapter.Base.Model;
using Util.Extensions;

namespace MetaAdapter.Base.Import;

/// <summary>
/// <param name="TableNameSource">Source table name</param>
/// <param name="TableNameTarget">Target table name</param>
/// <param name="Columns">Source columns</param>
/// <param name="HasUnloadedTargetColumns">Flag indicating if there are any unloaded (additional, unmapped) target columns</param>
/// <param name="ColumnsIntermidiate">Columns of the intermidiate table to create also containing the additional columns.</param>
/// </summary>
public record DataImportSettings
{
    public DataImportSettings() { }

    public required QualifiedName TableNameSource { get; init; }
    public required QualifiedName TableNameTarget { get; init; }
    public required ColumnModel[] Columns { get; init; }
    public required bool HasUnloadedTargetColumns { get; init; }
    public required ColumnModel[] ColumnsIntermidiate { get; init; }
    public required DateTime Timestamp { get; init; }
    public required int Partition { get; init; }
    public required bool Utf16 { get; init; }
    public required bool IdentityInsert { get; init; }
    public required string IngestionCodeCustom { get; init; }
    /// <summary>
    /// Defaults to an empty array, so callers can enumerate it without a null check.
    /// </summary>
    public string[] SqlScripts { get; set; } = [];
    public bool IsIngestionPerSlice { get; set; } = false;
    public string FileName { get; set; }
}
