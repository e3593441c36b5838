/*
 * The work items of a worker (DataContext) that create or drop objects on the
 * target: CreateSchema, CreateTable, CreateIndex, DropMySqlTempIndex, CreateForeignKey, DropTable
 * and CreateSequence.
 * The statements come from the planner (table and index SQL) or from the target's own SQL builders
 * (schema, foreign key, drop); every statement goes to the run's statement log (LogStatement) and, unless
 * the run only validates nothing (SkipValidation), is executed. Where the planner or the target
 * gives several statements for one object, they are tried in order until one succeeds. Table
 * creation and drop results go to the run through the gateway (OnTableCreated / ResolveName), as
 * the engine's handlers in 004 write them to their own writer.
 */
#nullable disable

using System;
using System.Linq;
using System.Threading.Tasks;

using Meta;
using Meta.Interfaces;
using Meta.Model;

using ReplicationEngine;

using Util;
using Util.Extensions;

public static class TargetObjectCreator
{
    public static async Task<ResultTuple> CreateSchemaAsync(DataContext context, SchemaDefinition schema, ExecutionOptions options)
    {
        string sql = context.TargetDatabase.SchemaSql(schema.SchemaName);
        if (sql.IsNullOrWhiteSpace())
        {
            return ResultTuple.Success;
        }

        return await ExecuteAsync(context, sql, options);
    }

    /// <summary>
    /// A relational target runs the CREATE TABLE statement, then the table and column comments;
    /// a file target opens and closes a writer for the table's columns, which creates the file.
    /// The table's status (Created or FailedCreating) goes to the run either way.
    /// </summary>
    public static async Task<ResultTuple> CreateTableAsync(DataContext context, TableDefinition table, ExecutionOptions options, IReportWriter reporter)
    {
        IDatabase database = context.TargetDatabase;
        ResultTuple result;
        if (table.Type == CreateTableType.Sql && database.IsRelational)
        {
            result = await ExecuteAsync(context, table.GetSql(), options);
            if (result.Failed)
            {
                result = ResultTuple.Failure($"Creating table {table.GetTargetFullName()} failed: {result.ErrorMessage}{Environment.NewLine}{table.GetSql()}", nameof(CreateTableAsync));
            }
        }
        else
        {
            try
            {
                if (!options.SkipValidation && database.SupportsTableCreation && !database.Engine.Type.DontCreateFileTablesEngine())
                {
                    await using (database.GetDirectTableWriter(database.Info, table.GetTargetFullName(), table.GetColumns(), null, table.GetMappingRule()?.Label))
                    {
                    }
                }

                result = ResultTuple.Success;
            }
            catch (Exception e)
            {
                result = ResultTuple.Failure($"Creating table {table.GetTargetFullName()} failed: {e.Message}", e, nameof(CreateTableAsync));
            }
        }

        await reporter.OnTableCreated(new TableCreationInfo(table.GetFullName(), result.Ok ? TableCreationStatus.Created : TableCreationStatus.FailedCreating));

        // The comments follow a created table; a comment that fails is only a warning.
        if (result.Ok && table.Type == CreateTableType.Sql && database.Engine.SupportsCommentsCreation && table.GetMappingRule() is { } rule)
        {
            foreach (string sql in (rule.Columns ?? []).Select(static c => c.GetDescription()).Prepend(rule.Label).Where(static s => s.HasContent()))
            {
                ResultTuple comment = await ExecuteAsync(context, sql, options);
                if (comment.Failed)
                {
                    context.ReportWarning($"Comment on table {table.GetTargetFullName()} failed: {comment.ErrorMessage}");
                }
            }
        }

        return result;
    }

    /// <summary>The index statements are alternatives (fewer columns, a plainer form): the first that runs creates the index.</summary>
    public static async Task<ResultTuple> CreateIndexAsync(DataContext context, IndexDefinition2 index, ExecutionOptions options)
    {
        ResultTuple result = await ExecuteFirstAsync(context, index.GetElementSql(), options);
        return result.Failed
            ? ResultTuple.Failure($"Creating index {index.GetIndexName()} on {index.GetTargetObjectName()} failed: {result.ErrorMessage}", nameof(CreateIndexAsync))
            : result;
    }

    /// <summary>Drops an index of a MySQL-family target's table (the temporary key of its auto-increment column).</summary>
    public static async Task<ResultTuple> DropIndexAsync(DataContext context, IndexDefinition2 index, ExecutionOptions options)
    {
        ResultTuple result = await ExecuteAsync(context, $"ALTER TABLE {context.TargetDatabase.Expanded(index.GetTargetObjectName())} DROP INDEX {context.TargetDatabase.Expanded(index.GetIndexName())}", options);
        return result.Failed
            ? ResultTuple.Failure($"Dropping index {index.GetIndexName()} on {index.GetTargetObjectName()} failed: {result.ErrorMessage}", nameof(DropIndexAsync))
            : result;
    }

    /// <summary>
    /// The key as the planner built it (ReplicationPlanner.BuildForeignKey): on the table named as
    /// "referenced", pointing at the "child" table, named by the child alias, with the parent
    /// columns referencing the referenced columns.
    /// </summary>
    public static async Task<ResultTuple> CreateForeignKeyAsync(DataContext context, ForeignKeyDefinition key, ExecutionOptions options)
    {
        QualifiedName tableName = key.GetReferencedTable();
        var constraint = new Constraint(key.GetChildAlias()?.Name, tableName, ConstraintType.ForeignKey)
        {
            ForeignTableName = key.GetChildTable(),
            UpdateAction = key.GetOnUpdateAction(),
            DeleteAction = key.GetOnDeleteAction()
        };
        string[] columns = key.GetParentColumns() ?? [];
        string[] referenced = key.GetReferencedColumns() ?? [];
        for (int i = 0; i < columns.Length && i < referenced.Length; i++)
        {
            constraint.AddFkColumn(columns[i], referenced[i]);
        }

        ResultTuple result = await ExecuteFirstAsync(context, context.TargetDatabase.ForeignKeySql(tableName, constraint), options);
        return result.Failed
            ? ResultTuple.Failure($"Creating foreign key {constraint.ConstraintName} on {tableName} failed: {result.ErrorMessage}", nameof(CreateForeignKeyAsync))
            : result;
    }

    /// <summary>
    /// Drops the target table (a file target drops its file). A dropped table leaves the target's
    /// model (ResolveName); a failed drop marks the table FailedDropping.
    /// </summary>
    public static async Task<ResultTuple> DropTableAsync(DataContext context, NameMapping table, ExecutionOptions options, IReportWriter reporter)
    {
        IDatabase database = context.TargetDatabase;
        ResultTuple result;
        if (!database.IsRelational)
        {
            result = options.SkipValidation ? ResultTuple.Success : database.DropTableFile(table.GetTargetName());
        }
        else
        {
            string sql = database.TableDropDdl(table.GetTargetName());
            context.LogStatement(sql, 0, 0);
            result = options.SkipValidation ? ResultTuple.Success : await database.TableDrop(table.GetTargetName(), 30);
        }

        if (result.Ok)
        {
            await reporter.ResolveName(table.GetSourceName());
            return result;
        }

        await reporter.OnTableCreated(new TableCreationInfo(table.GetSourceName(), TableCreationStatus.FailedDropping));
        return ResultTuple.Failure($"Dropping table {table.GetTargetName()} failed: {result.ErrorMessage}", nameof(DropTableAsync));
    }

    /// <summary>
    /// Moves the sequence behind the target table's incrementing column past the rows the load
    /// wrote, so that new rows get new numbers. Only PostgreSQL targets keep such a sequence apart
    /// from the column here; other targets need nothing.
    /// </summary>
    public static async Task<ResultTuple> CreateSequenceAsync(DataContext context, ObjectIdentity sequence, ExecutionOptions options)
    {
        IDatabase database = context.TargetDatabase;
        if (!sequence.Engine.IsPostgresEngine())
        {
            return ResultTuple.Success;
        }

        string table = database.Expanded(sequence.GetName());
        string column = database.Expanded(sequence.GetAlias());
        string sql = $"SELECT setval(pg_get_serial_sequence(@table, @column), COALESCE(MAX({column}), 0) + 1, false) FROM {table}";
        context.LogStatement(sql, 0, 0);
        if (options.SkipValidation)
        {
            return ResultTuple.Success;
        }

        try
        {
            await database.ExecuteSqlAsync(sql, [new CommandParameter("@table", table, ColumnType.NVARCHAR), new CommandParameter("@column", sequence.GetAlias(), ColumnType.NVARCHAR)]);
            return ResultTuple.Success;
        }
        catch (Exception e)
        {
            return ResultTuple.Failure($"Setting the sequence of {table}.{column} failed: {e.Message}", e, nameof(CreateSequenceAsync));
        }
    }

    private static Task<ResultTuple> ExecuteAsync(DataContext context, string sql, ExecutionOptions options)
    {
        context.LogStatement(sql, 0, 0);
        return options.SkipValidation ? Task.FromResult(ResultTuple.Success) : context.TargetDatabase.ExecuteSqlSafeAsync(sql);
    }

    /// <summary>Runs the statements in order and stops at the first that succeeds; the first failure is kept when none does.</summary>
    private static async Task<ResultTuple> ExecuteFirstAsync(DataContext context, string[] statements, ExecutionOptions options)
    {
        ResultTuple first = null;
        foreach (string sql in (statements ?? []).Where(static s => s.HasContent()))
        {
            ResultTuple result = await ExecuteAsync(context, sql, options);
            if (result.Ok)
            {
                return result;
            }

            first ??= result;
        }

        return first ?? ResultTuple.Success;
    }
}
