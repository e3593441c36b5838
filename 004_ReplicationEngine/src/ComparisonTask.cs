/*
 * Holds one source-to-target table comparison job: the two table names, the column mapping set,
 * comparison options, source and target column lists, a filter text, a settable Runner statistics
 * object and an enabled flag kept outside the init-only properties. The two index methods relate
 * the job's SourceColumns to the mapping set's Mappings by source column name, from opposite
 * directions. PrintMembers feeds the record's synthesized ToString with labelled values.
 */
using System;
using System.Linq;
using System.Text;

public sealed record ComparisonTask
{
    public required Meta.QualifiedName SourceTable { get; init; }

    public required Meta.QualifiedName TargetTable { get; init; }

    public required Meta.Loader.LoaderColumnMappingSet ColumnMappings { get; init; }

    public string? Label { get; init; }

    public string? Alias { get; init; }

    public required ReplicationEngine.Options.DataComparisonOptions ComparisonOptions { get; init; }

    public required string[] SourceColumns { get; init; }

    public required string[] TargetColumns { get; init; }

    public required string Filter { get; init; }

    public required RecordStatistics Runner { get; set; }

    private bool isEnabled;

    public bool GetIsEnabled() => isEnabled;

    public void SetIsEnabled(bool value) => isEnabled = value;

    public int[] GetSourceColumnIndexes()
    {
        var mappings = ColumnMappings.Mappings.Select(d => d.Source.Name).ToArray();

        // For each source column, finds the position of the first mapping with that source name,
        // or -1 when there is none; mappings [a,b,c] and SourceColumns [c,x] give [2,-1].
        return SourceColumns.Select(name => Array.IndexOf(mappings, name)).ToArray();
    }

    /// <summary>
    /// Marks each mapping index with -1 when its source name appears in SourceColumns, then drops
    /// the -1s; with the example above the result is [0,1].
    /// </summary>
    public int[] GetUnmatchedColumnIndexes()
        => [.. ColumnMappings.Mappings.Select((d, b)
            => SourceColumns.Contains(d.Source.Name) ? -1 : b)
            .Where(d => d >= 0)];

    private bool PrintMembers(StringBuilder builder)
    {
        builder.Append(ResourceStrings.GetString(-1948842286));
        builder.Append(SourceTable);
        builder.Append(ResourceStrings.GetString(-1948842641));
        builder.Append(TargetTable);
        builder.Append(ResourceStrings.GetString(-1948839856));
        builder.Append(ColumnMappings);
        builder.Append(ResourceStrings.GetString(-1948839810));
        builder.Append(Label);
        builder.Append(ResourceStrings.GetString(-1948839835));
        builder.Append(Alias);
        builder.Append(ResourceStrings.GetString(-1948839924));
        builder.Append(ComparisonOptions);
        builder.Append(ResourceStrings.GetString(-1948839878));
        builder.Append((object)SourceColumns);
        builder.Append(ResourceStrings.GetString(-1948839458));
        builder.Append((object)TargetColumns);
        builder.Append(ResourceStrings.GetString(-1948839486));
        builder.Append(Filter);
        builder.Append(ResourceStrings.GetString(-1948802271));
        builder.Append(Runner);
        builder.Append(ResourceStrings.GetString(-1948839448));
        builder.Append(GetIsEnabled().ToString());
        return true;
    }
}
