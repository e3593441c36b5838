/*
 * The private steps of MetadataLoader that its stage methods call and no file
 * held: the staging pass's capture and restore of table state (MetadataLoader.TablesAndIndices.cs), the load
 * order by foreign keys (MetadataLoader.LoadStages.cs), the foreign-key work (collecting, grouping and
 * describing each key for the CreateForeignKey item), the engine-specific preparation, the
 * progress timer the runners share, and the run over a table selection that MetadataSource offers.
 */
using System.Collections.Immutable;
using Meta;
using Meta.Interfaces;
using Meta.Model;
using ReplicationEngine;
using ReplicationEngine.Options;
using Util;

public sealed partial class MetadataLoader
{
    /// <summary>
    /// Progress callbacks of the runners fire once a second until the timer is disposed.
    /// </summary>
    public static Timer CreateProgressTimer(TimerCallback callback) =>
        new(callback, null, TimeSpan.FromSeconds(1), TimeSpan.FromSeconds(1));

    /// <summary>
    /// Runs the loader over the tables that the selection names: all tables, those given by name,
    /// or all the others.
    /// </summary>
    public async Task<ResultTuple> ExecuteAsync(TableSelection selection, QualifiedName[] tableNames, bool onlyOwnTransactions)
    {
        await ReplicateTablesAsync(false, tableNames, selection);
        return await RunPipelineAsync();
    }

    /// <summary>
    /// The engines choose among their own load modes (IDatabase.OptimalLoadMode); the loader knows
    /// the same ways of writing rows by its own names: a bulk copy, one or many rows per INSERT
    /// ... VALUES, rows joined by SELECT ... UNION ALL, parameter-bound rows, or one statement per
    /// row. A table's own copy settings (COPY, BULK_INSERT) ask for the bulk copy, a plain Insert
    /// one row per INSERT, Hierarchical the hierarchical file writer. Modes the loader knows
    /// already pass unchanged. (003's table-data handler maps its modes here too.)
    /// </summary>
    internal static LoadMode ToLoaderMode(LoadMode mode) => mode switch
    {
        LoadMode.Bulk or LoadMode.BulkCopy or LoadMode.BulkInsert or LoadMode.COPY or LoadMode.BULK_INSERT => LoadMode.Copy,
        LoadMode.SingleRowValues or LoadMode.Insert => LoadMode.InsertCopy,
        LoadMode.Hierarchical => LoadMode.DirectHierarchical,
        LoadMode.MultiRowValues => LoadMode.InsertMultizoneCopy,
        LoadMode.MultiRowSelect => LoadMode.Query,
        LoadMode.SingleRowVarBinding => LoadMode.DifferentialCopy,
        LoadMode.MultiInsertBlock => LoadMode.Script,
        _ => mode,
    };

    private IndexDefinition.IndexColumnSpec ApplyDatabaseCasing(IndexDefinition.IndexColumnSpec spec, IDatabase tableDatabase) =>
        new(GetDatabase().ApplyCasing(spec.Name, tableDatabase.IsCaseSensitiveIdentifier(spec.Name), replicationOptions.GetCasingMode()), spec.SortDirection);

    private static bool MatchesName(ColumnDefinition column, IndexDefinition.IndexColumnSpec spec) => column.GetColumnName() == spec.Name;

    /// <summary>
    /// What the staging pass changes on a table and restores afterwards.
    /// </summary>
    private static (ReplicationTable Table, QualifiedName Name, bool NeedsSkipping, TableCreationStatus Status, TableCreation Mode, ImmutableArray<ColumnDefinition> Columns) CaptureTableState(ReplicationTable table) =>
        (table, table.GetTargetName(), !table.IsSelected(), table.GetProgressCounters().GetStatus(), table.GetTableCreation(), table.GetColumnMappings().ToImmutableArray());

    private static bool MatchesKey((ReplicationTable Table, QualifiedName Name, bool NeedsSkipping, TableCreationStatus Status, TableCreation Mode, ImmutableArray<ColumnDefinition> Columns) plan, ReplicationTable table) =>
        plan.Table == table;

    private static bool MatchesColumnName(ColumnDefinition planned, ColumnDefinition column) => planned.GetColumnName() == column.GetColumnName();

    private static void ApplyColumn((ReplicationTable Table, QualifiedName Name, bool NeedsSkipping, TableCreationStatus Status, TableCreation Mode, ImmutableArray<ColumnDefinition> Columns) plan, ColumnDefinition column) =>
        plan.Table.AddColumnMapping(column);

    private static void RestoreName((ReplicationTable Table, QualifiedName Name, bool NeedsSkipping, TableCreationStatus Status, TableCreation Mode, ImmutableArray<ColumnDefinition> Columns) plan) =>
        plan.Table.SetTargetName(plan.Name);

    /// <summary>
    /// Splits the tables into those whose target holds a foreign key to another table (later) and
    /// the rest, which the others may reference and so load first (earlier).
    /// </summary>
    private static (IEnumerable<ReplicationTable> Later, IEnumerable<ReplicationTable> Earlier) SplitTablesByDependencies(ReplicationTable[] tables, List<TableFkInfo> foreignKeys)
    {
        bool referencesOther(ReplicationTable table) =>
            foreignKeys.Any(key => key.TableName == table.GetTargetName() && key.ForeignTableName != key.TableName);
        return (tables.Where(referencesOther).ToArray(), tables.Where(table => !referencesOther(table)).ToArray());
    }

    /// <summary>
    /// Keeps the count of rows the copy reached as the table's count of this run.
    /// </summary>
    private static void CopyLoadPosition(ReplicationTable table) =>
        table.GetTableSettings().RecordsRun = table.GetProgressCounters().GetResult().RecordsProcessed;

    /// <summary>
    /// Tables with both a cut-off column and a hot cut-off value.
    /// </summary>
    private static bool HasSourceAndTarget(ReplicationTable table) => table.HasCutOffColumns();

    /// <summary>
    /// Loads the named tables through the copy batch, each one on its own when asked to.
    /// </summary>
    private Task ProcessDependenciesAsync(QualifiedName[] tableNames, bool oneAtATime)
    {
        var batch = new LoadBatch { Loader = this, NormalizeLoadModes = CanUseSingleInserts() };
        batch.Tables = tableNames.Select(FindTableByName).Where(table => table != null).ToArray();
        return batch.ExportTablesAsync(batch.Tables, oneAtATime);
    }

    /// <summary>
    /// Targets of the Db2 family, and PostgreSQL from version 10, have identity columns of their
    /// own: no step is needed before the tables are created.
    /// </summary>
    private Task<ResultTuple> ProcessDb2SchemaAsync() => ResultTuple.SuccessTask;

    /// <summary>
    /// Oracle, and PostgreSQL before version 10, number rows through sequences, which the
    /// CreatingSequences stage makes: nothing is needed before the tables are created.
    /// </summary>
    private Task<ResultTuple> ProcessOracleSchemaAsync() => ResultTuple.SuccessTask;

    /// <summary>
    /// The selected foreign keys of the tables that were created or found and that take foreign
    /// keys, each with a resolved target table.
    /// </summary>
    private List<(ReplicationTable, ForeignKeyDefinition)> CollectForeignKeys() =>
        GetTables()
            .Where(table => table.GetCreateForeignKeys() && table.GetProgressCounters().IsTableReady())
            .SelectMany(table => table.GetForeignKeys()
                .Where(foreignKey => foreignKey.IsSelected && foreignKey.TargetForeignTableName != null)
                .Select(foreignKey => (table, foreignKey)))
            .ToList();

    /// <summary>
    /// Groups the keys so that no group holds two keys of the same table: the first key of every
    /// table, then the second, and so on. A group's keys can then alter their tables side by side.
    /// </summary>
    private static IEnumerable<HashSet<(ReplicationTable, ForeignKeyDefinition)>> GroupForeignKeysByLevel(List<(ReplicationTable, ForeignKeyDefinition)> foreignKeys) =>
        foreignKeys.GroupBy(item => item.Item1)
            .SelectMany(group => group.Select((item, level) => (item, level)))
            .GroupBy(entry => entry.level, entry => entry.item)
            .OrderBy(group => group.Key)
            .Select(group => group.ToHashSet());

    /// <summary>
    /// Describes one foreign key for the CreateForeignKey item: its name, the table that holds it
    /// and the table it references with their columns, its actions, and the statements that
    /// create it on the target (tried in order until one succeeds). Keys without target columns
    /// or target table get none.
    /// </summary>
    private ForeignKeyDefinition2 BuildForeignKeyInfo(ReplicationTable table, ForeignKeyDefinition foreignKey)
    {
        if (foreignKey.TargetColumns is not { Length: > 0 } || foreignKey.TargetForeignColumns is not { Length: > 0 }
            || foreignKey.TargetForeignTableName == null)
            return null;

        var constraint = new Constraint((foreignKey.TargetName ?? foreignKey.Name).Name, table.GetTargetName(), ConstraintType.ForeignKey);
        for (int i = 0; i < foreignKey.TargetColumns.Length; i++)
            constraint.AddFkColumn(foreignKey.TargetColumns[i], foreignKey.TargetForeignColumns[i]);
        constraint.ForeignTableName = foreignKey.TargetForeignTableName;
        constraint.UpdateAction = foreignKey.TargetForeignKeyUpdateAction;
        constraint.DeleteAction = foreignKey.TargetForeignKeyDeleteAction;

        var definition = new ForeignKeyDefinition2();
        definition.SetChildSchema(foreignKey.TargetName ?? foreignKey.Name);
        definition.SetParentSchema(table.GetTargetName());
        definition.SetChildTable(foreignKey.TargetForeignTableName);
        definition.SetParentTable(foreignKey.TargetForeignTableName);
        definition.SetParentColumns(foreignKey.TargetForeignColumns);
        definition.SetChildColumns(foreignKey.TargetColumns);
        definition.SetOnDeleteAction(foreignKey.TargetForeignKeyDeleteAction);
        definition.SetOnUpdateAction(foreignKey.TargetForeignKeyUpdateAction);
        definition.SetIncludedColumns(GetDatabase().ForeignKeySql(table.GetTargetName(), constraint));
        return definition;
    }
}
