/*
 * Holds one index's settings: its name, type, target name, ordering, and the source and target
 * column lists, where each column carries a sort direction. JSON in the older format stores
 * columns as plain arrays of names. The Columns and TargetColumns properties turn those arrays
 * into column specs on read. Because their getters always return null, they are left out on write,
 * so saved files carry only the customized arrays.
 */
using Meta.Model;
using static Meta.Model.Index;
using System;
using System.Linq;
using System.Text.Json.Serialization;

public sealed class IndexDefinition3(string name, IndexType type, IndexSubType subType)
{
    public IndexType Type { get; init; } = type;
    public IndexSubType SubType { get; init; } = subType;
    public string Name { get; init; } = name;
    public string TargetName { get; set; }
    public bool Ordered { get; set; } = false;

    [Obsolete("Do not use, for JSON compatibility reasons only.")]
    [JsonPropertyName(nameof(Columns))]
    [JsonIgnore(Condition = JsonIgnoreCondition.WhenWritingNull)]
    public string[] Columns
    {
        get => null;
        // A null array gives an empty list, never null; for example, ["Id","Name"] becomes two
        // specs with the default direction.
        set => CustomizedColumns = value?.Select(x => new ColumnSpec(x)).ToArray() ?? [];
    }

    [Obsolete("Do not use, for JSON compatibility reasons only.")]
    [JsonIgnore(Condition = JsonIgnoreCondition.WhenWritingNull)]
    [JsonPropertyName(nameof(TargetColumns))]
    public string[] TargetColumns
    {
        get => null;
        set => CustomizedTargetColumns = value?.Select(x => new ColumnSpec(x)).ToArray() ?? [];
    }

    [JsonPropertyName(nameof(CustomizedColumns))]
    public ColumnSpec[] CustomizedColumns { get; set; } = [];

    [JsonPropertyName(nameof(CustomizedTargetColumns))]
    public ColumnSpec[] CustomizedTargetColumns { get; set; } = [];

    /// <summary>
    /// Only the target columns are converted, in their stored order, through the implicit operator
    /// on ColumnSpec.
    /// </summary>
    public IndexColumn[] ToIndexColumns() => CustomizedTargetColumns.Select(x => (IndexColumn)x).ToArray();

    public sealed record ColumnSpec
    {
        private string name;
        private IndexDirection sortDirection;

        public ColumnSpec() { }

        public ColumnSpec(string name, IndexDirection sortDirection = default)
        {
            Name = name;
            SortDirection = sortDirection;
        }

        public string Name
        {
            get => name;
            set => name = value;
        }

        /// <summary>The column's name on the target, cased for the target engine; its name until set.</summary>
        [JsonIgnore]
        public string TargetName { get => targetName ?? Name; init => targetName = value; }
        private string targetName;

        /// <summary>Whether the source reports the column's name as case-sensitive.</summary>
        [JsonIgnore]
        public bool Case { get; init; }

        public IndexDirection SortDirection
        {
            get => sortDirection;
            set => sortDirection = value;
        }

        public static implicit operator IndexColumn(ColumnSpec c) => new(c.Name, c.SortDirection);
    }
}
