/*
 * Two mutable records for schema differencing: RelationSpec pairs a source and target name with an
 * optional condition text and FileNameSet column list, and IndexDefinition2 describes an index on
 * a table with its filter, key columns, included columns and index type. Every field is private,
 * starts at its default because there is no constructor, and is reached only through Get/Set
 * method pairs. Each PrintMembers writes labelled values for the record's synthesized ToString.
 */
using System.Text;

public sealed record RelationSpec
{
    private Meta.QualifiedName sourceName;

    private Meta.QualifiedName targetName;

    private string? condition;

    private FileNameSet[]? columns;

    public Meta.QualifiedName GetSourceName() => sourceName;

    public void SetSourceName(Meta.QualifiedName value) => sourceName = value;

    public Meta.QualifiedName GetTargetName() => targetName;

    public void SetTargetName(Meta.QualifiedName value) => targetName = value;

    public string? GetCondition() => condition;

    public void SetCondition(string? value) => condition = value;

    public FileNameSet[]? GetColumns() => columns;

    /// <summary>
    /// Records compare and hash by their fields, so calling any setter on an instance already used
    /// as a dictionary key or set member changes its equality and hash.
    /// </summary>
    public void SetColumns(FileNameSet[]? value) => columns = value;

    private bool PrintMembers(StringBuilder builder)
    {
        builder.Append(ResourceStrings.GetString(-1948842286));
        builder.Append(GetSourceName());
        builder.Append(ResourceStrings.GetString(-1948842641));
        builder.Append(GetTargetName());
        builder.Append(ResourceStrings.GetString(-1948837110));
        builder.Append(GetCondition());
        builder.Append(ResourceStrings.GetString(-1948836898));
        // The array goes through Append(object): null adds nothing, and an array adds its type
        // name rather than its items.
        builder.Append((object?)GetColumns());
        return true;
    }
}

public sealed record IndexDefinition2
{
    private Meta.QualifiedName indexName;

    private Meta.QualifiedName tableName;

    private string? filter;

    private string[]? columns;

    private string[]? includedColumns;

    private Meta.Model.IndexType indexType;

    public Meta.QualifiedName GetIndexName() => indexName;

    public void SetIndexName(Meta.QualifiedName value) => indexName = value;

    public Meta.QualifiedName GetTableName() => tableName;

    public void SetTableName(Meta.QualifiedName value) => tableName = value;

    public string? GetFilter() => filter;

    public void SetFilter(string? value) => filter = value;

    public string[]? GetColumns() => columns;

    public void SetColumns(string[]? value) => columns = value;

    public string[]? GetIncludedColumns() => includedColumns;

    public void SetIncludedColumns(string[]? value) => includedColumns = value;

    public Meta.Model.IndexType GetIndexType() => indexType;

    public void SetIndexType(Meta.Model.IndexType value) => indexType = value;

    /// <summary>
    /// The first two labels use the same resource ids as RelationSpec and ComparisonTask.
    /// </summary>
    private bool PrintMembers(StringBuilder builder)
    {
        builder.Append(ResourceStrings.GetString(-1948842286));
        builder.Append(GetIndexName());
        builder.Append(ResourceStrings.GetString(-1948842641));
        builder.Append(GetTableName());
        builder.Append(ResourceStrings.GetString(-1948837360));
        builder.Append(GetFilter());
        builder.Append(ResourceStrings.GetString(-1948837317));
        builder.Append((object?)GetColumns());
        builder.Append(ResourceStrings.GetString(-1948836898));
        builder.Append((object?)GetIncludedColumns());
        builder.Append(ResourceStrings.GetString(-1948789371));
        builder.Append(GetIndexType().ToString());
        return true;
    }
}
