/*
 * The engine contract that BaseEngine implements and the callers reach through
 * IDatabase.Engine: identity, delimiters, literal and identifier rules and type mapping.
 */
using System.Collections.Frozen;
using Meta.Model;
using Util;

namespace Meta.Interfaces
{

/// <summary>
/// Every engine is also an IUnderstandsDefaultValue, so the same object that maps types also reads
/// and writes column defaults.
/// </summary>
public interface IEngine : IUnderstandsDefaultValue
{
    EngineType Type { get; }
    string Name { get; }
    char OpeningDelimiter { get; }
    char ClosingDelimiter { get; }
    bool SupportsSchemas { get; }
    int MaxIdentifierLength { get; }
    int MaxTableNameLength { get; }
    bool AlwaysUsesEncryption { get; }
    bool CanReadViewsAsTables { get; }
    bool CanCreateTables { get; }
    bool CanTruncateTable { get; }
    bool CanCleanupStorage { get; }
    bool SupportsCommentsCreation { get; }
    bool IsDataWarehouse { get; }
    bool IsStreamable { get; }
    char[] WhitespaceCharacters { get; }
    char[] DelimiterCharacters { get; }
    string StatementDelimiter { get; }
    FrozenSet<ColumnType> NonIndexableTypes { get; }
    /// <summary>
    /// The only member a caller can set; null is allowed.
    /// </summary>
    QuoteEscape? EscapeMode { get; set; }

    /// <summary>
    /// SanitizedDataType and ColumnDefaultMapping both take an optional DatabaseAttributes; the
    /// SanitizedDataType of CsvEngine, for one, does not use it.
    /// </summary>
    ColumnDataType SanitizedDataType(ColumnDataType dataType, DatabaseAttributes? attributes = null);
    ColumnDataType ColumnDefaultMapping(ColumnDataType dataType, DatabaseAttributes? attributes = null);
    bool Indexable(ColumnType type);
    string? Escape(string? value);
    string SqlValue(SimpleDataType dataType, bool notNull, object? value);
    QualifiedName Sanitized(QualifiedName originalName, string defaultSchema = "", int maxIdentifierLength = -1);
    string Sanitized(string originalName, int maxIdentifierLength = -1, MetadataObjectType? metaType = null);
    /// <summary>
    /// Three overloads: the ObjectName and FullyQualifiedName forms accept null and are declared to
    /// return a nullable string, while the string form is declared to return a non-null string.
    /// </summary>
    string ExpandedIfNeeded(string name);
    string? ExpandedIfNeeded(ObjectName? name);
    string? ExpandedIfNeeded(FullyQualifiedName? name);
    bool ShouldExpand(string name);
    bool NamesMatch(FullyQualifiedName a, FullyQualifiedName b);
}

/// <summary>An engine that turns default values into its own text; handed to DefaultValue.</summary>
public interface IUnderstandsDefaultValue
{
    /// <summary>
    /// The two directions of one conversion: default text to a DefaultValue, and a DefaultValue
    /// back to text; both take the column type.
    /// </summary>
    DefaultValue ParseDefaultValue(string value, ColumnType columnType);
    string DefaultValueString(IDefaultValue defaultValue, ColumnType columnType);
}

}

