/*
 * The small matchers the planner's parts build around one value and pass as method groups: a table,
 * column, index column or foreign key of a given name.
 */
#nullable disable

using System;
using System.Linq;

using Meta;
using Meta.Model;

using MetaAdapter.Base.Model;

using TableStateSnapshot = (TableReplicationConfig Table, Meta.QualifiedName TargetName, bool ManuallyMapped, ReplicationEngine.TableCreationStatus Status, ReplicationEngine.Options.TableCreation TableCreation, System.Collections.Immutable.ImmutableArray<CustomizedColumn> Columns);

public sealed partial class ReplicationPlanner
{
    /// <summary>A pending work item of the table.</summary>
    private sealed class TableMatch
    {
        public TableReplicationConfig Target;

        internal bool MatchesName(WorkItem2 item) => Equals(item.GetQualifiedName(), Target.Name);
    }

    /// <summary>The table a foreign key references.</summary>
    private sealed class ForeignKeyMatcher
    {
        public Constraint constraint;

        internal bool MatchesForeignTable(TableReplicationConfig table) =>
            Equals(table.Name.WithoutDatabaseAlias(), constraint.ForeignTableName?.WithoutDatabaseAlias());
    }

    /// <summary>The columns of a foreign key on both of its tables.</summary>
    private sealed class TableColumnResolver
    {
        public TableReplicationConfig SourceMapping;
        public TableReplicationConfig TargetMapping;

        internal CustomizedColumn FindSourceColumn(string name) => SourceMapping?.FindColumnByName(name);

        internal CustomizedColumn FindTargetColumn(string name) => TargetMapping?.FindColumnByName(name);
    }

    /// <summary>The index column of a mapped column.</summary>
    private sealed class IndexColumnMatcher
    {
        public CustomizedColumn Column;

        internal bool MatchesIndexColumn(IndexColumn indexColumn) => string.Equals(indexColumn.Name, Column.Name, StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>The snapshot entry of a table.</summary>
    private sealed class NameMatcher
    {
        public TableReplicationConfig table;

        internal bool HasName(TableStateSnapshot snapshot) => ReferenceEquals(snapshot.Table, table);
    }

    /// <summary>The snapshot column of a mapped column.</summary>
    private sealed class ColumnBinding
    {
        public CustomizedColumn target;

        internal bool MatchesName(CustomizedColumn column) => string.Equals(column.Name, target.Name, StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>The local and referenced column at one position of a foreign key.</summary>
    private sealed class ForeignKeyColumnMatcher
    {
        public ColumnMapping Key;
        public int ColumnIndex;

        internal bool MatchesSourceColumn(TableColumn column) => string.Equals(column.Name, Key.SourceColumns[ColumnIndex], StringComparison.OrdinalIgnoreCase);

        internal bool MatchesForeignColumn(TableColumn column) => string.Equals(column.Name, Key.SourceForeignColumns[ColumnIndex], StringComparison.OrdinalIgnoreCase);
    }

    /// <summary>A foreign key that the column is part of.</summary>
    private sealed class ForeignKeyColumnFilter
    {
        public CustomizedColumn ForeignKeyTable;

        internal bool IsForeignKeyColumnMatch(ColumnMapping foreignKey) =>
            foreignKey.SourceColumns.Contains(ForeignKeyTable.OriginalColumn?.Name ?? ForeignKeyTable.Name, StringComparer.OrdinalIgnoreCase);
    }

    /// <summary>One column pair of a foreign key: the key column and the column it references.</summary>
    private sealed class ForeignKeyBuilder
    {
        public ForeignKeyDefinition ForeignKeyInfo;

        internal FkColumnModel CreateFkColumnModel(string parentColumn)
        {
            int index = Array.IndexOf(ForeignKeyInfo.GetParentColumns(), parentColumn);
            return new FkColumnModel { FkColumnName = parentColumn, PkColumnName = ForeignKeyInfo.GetReferencedColumns()[index] };
        }
    }

    /// <summary>The saved column selection of a table.</summary>
    private sealed class TableNameFilter2
    {
        public TableReplicationConfig Table;

        internal bool IsNameMatch((QualifiedName Name, System.Collections.Generic.IEnumerable<string> Columns) selection) => Equals(selection.Name, Table.Name);
    }
}
