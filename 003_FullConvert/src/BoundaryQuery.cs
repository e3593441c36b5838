/*
 * Builds a query over the source key column, reads one nullable date from the first row, and turns
 * that date into SQL literals for both the source and the target dialect. Each literal is joined
 * to its side's quoted key column with the same resource operator. The two conditions are then
 * passed together as one filter on the target table to the report writer. Retries come from the
 * execution options, and the method always returns success once the filter is applied.
 */
using System;
using System.Data;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Util;
using Util.Extensions;

internal sealed class BoundaryQuery
{
    public static async Task<ResultTuple> ComputeBoundariesAsync(DataContext context, BoundarySpec spec, ExecutionOptions options, IReportWriter writer)
    {
        IDatabase source = context.SourceDatabase;
        string sourceTable = source.Expanded((QualifiedName)spec.SourceTableName);
        string quotedSourceKeyColumn = source.Expanded(spec.KeyColumn);
        // The prefix resource is added only when the condition has content; otherwise the null
        // interpolates as an empty string and the query has no filter.
        string whereClause = spec.Condition.HasContent() ? StringResources.GetString(-1029296755) + spec.Condition : null;
        
        string cmdText = $"{StringResources.GetString(-1029182447)}{quotedSourceKeyColumn}{StringResources.GetString(-1029182461)}{sourceTable}{whereClause}{source.Engine.StatementDelimiter}";    
        DateTime? start = null;

        // The reader is disposed before any further work, so the connection is free again when the
        // literals are built.
        using (IDataReader reader = await source.GetReaderAsync(cmdText, options.MaxRetries)) 
		{	
			// Only the first column of the first row is read; with no rows, start stays null.
			if (reader.Read()) 
				start = reader[0].ToNullableDateTime();
		}            

        // The same start value is rendered twice, once with source engine rules and the source key
        // type and once at 33 with target rules, so each condition is valid in its own dialect.
        string quotedStartValue = source.Engine.SqlValue(new SimpleDataType(new ColumnDataType(source.Engine.Type, spec.SourceKeyDataType), default(ColumnType)), false, start);
        string startCondition = quotedSourceKeyColumn + StringResources.GetString(-1029293077) + quotedStartValue;

        IDatabase target = context.GetTargetDatabase((QualifiedName)spec.TargetTableName);
        string quotedKeyColumnName = target.Expanded(spec.TargetKeyColumn);
        string quotedSqlStartValue = target.Engine.SqlValue(new SimpleDataType(new ColumnDataType(target.Engine.Type, spec.TargetKeyDataType), default(ColumnType)), false, start);
        string startConditionSql = quotedKeyColumnName + StringResources.GetString(-1029293077) + quotedSqlStartValue;

        // The target-side condition goes first and the source-side condition second in the object
        // reference.
        await writer.ApplyFilter(new ObjectReference(spec.TargetTableName, startConditionSql, startCondition)).ConfigureAwait(false);
        return ResultTuple.Success;
    }
}
