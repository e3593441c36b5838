/*
 * Builds an ordered list of source-to-target column pairs for a load and answers lookups over it.
 * Pairs are made by position, so the i-th source column loads into the i-th target column. The
 * getters project that list into parallel arrays of columns, types or names, all in the same
 * order. GetTargetNameOf resolves one source name to its target.
 */
using Meta.Interfaces;
using Meta.Model;
using Util.Extensions;

namespace Meta.Loader;

public record LoaderColumnMappingSet {
    public LoaderColumnMappingSet() {
    }

    public LoaderColumnMappingSet(
        IEnumerable<TableColumn?> sourceColumns,
        IEnumerable<TableColumn?> targetColumns
    ) {
        var sources = sourceColumns.ExceptNull().ToArray();
        var targets = targetColumns.ExceptNull().ToArray();

        // Lengths are compared after ExceptNull, not on the raw inputs, and a mismatch rejects the
        // whole set.
        if (sources.Length != targets.Length) {
            throw new ArgumentException("Source and target column lists must have the same length.");
        }

        Mappings = new LoaderColumnMapping[sources.Length];

        for (var i = 0; i < sources.Length; i++) {
            // For example, sources [a, b] and targets [x, y] give the pairs a to x and b to y.
            Mappings[i] = new LoaderColumnMapping(new LoaderColumnInfo(sources[i]), new LoaderColumnInfo(targets[i]));
        }
    }

    public LoaderColumnMapping[] Mappings {
        get;
        init;
    }

    public LoaderColumnInfo[] GetSourceColumns() {
        return Mappings.Select(a => a.Source).ToArray();
    }

    public LoaderColumnInfo[] GetTargetColumns() {
        return Mappings.Select(a => a.Target).ToArray();
    }

    public ColumnType[] GetSourceTypes() {
        return Mappings.Select(a => a.Source.DataType.Type).ToArray();
    }

    public ColumnType[] GetTargetTypes() {
        return Mappings.Select(a => a.Target.DataType.Type).ToArray();
    }

    public ColumnDataType[] GetSourceDataTypes(EngineType engineType) {
        return Mappings.Select(a => new ColumnDataType(engineType, a.Source.DataType)).ToArray();
    }

    public ColumnDataType[] GetTargetDataTypes(EngineType engineType) {
        return Mappings.Select(a => new ColumnDataType(engineType, a.Target.DataType)).ToArray();
    }

    public string[] GetSourceColumnNames() {
        return this.GetSourceColumns().Select(a => a.Name).ToArray();
    }

    public string[] GetTargetColumnNames() {
        return this.GetTargetColumns().Select(a => a.Name).ToArray();
    }

    public bool ContainsSource(string sourceName) {
        return Mappings.Any(a => a.Source.Name == sourceName);
    }

    /// <summary>
    /// The name match is exact and case-sensitive. With duplicate source names the first pair wins,
    /// and a missing name throws, so callers can check ContainsSource first.
    /// </summary>
    public string GetTargetNameOf(string sourceName) {
        var columnMapping = Mappings.FirstOrDefault(a => a.Source.Name == sourceName);

        if (columnMapping != null) {
            return columnMapping.Target.Name;
        }

        throw new Exception($"Column mapping for source column '{sourceName}' does not exist.");
    }
}
