/*
 * The table-fingerprint path of ValidationTasks, which ValidateAsync names and no
 * file held. Each row of the compared columns is hashed with RowHashing and the row hashes are
 * summed, so the fingerprint does not depend on the order the rows come in. DataValidator compares
 * the source's and the target's fingerprints, which travel in the task's duration field.
 */
using Meta;
using Meta.Interfaces;
using ReplicationEngine;
using ReplicationEngine.Options;

public static partial class ValidationTasks
{
	private static async Task ValidateTableHashAsync(ReplicationSpec spec, ChangeWriter writer, NameOptions options, IDatabase database,
		IDatabase sourceDatabase, IDatabase targetDatabase)
	{
		bool isSource = spec.GetEnabled();
		IDatabase reading = isSource ? sourceDatabase : targetDatabase;
		QualifiedName tableName = isSource ? spec.SourceName : spec.GetTargetName();
		string[] columns = isSource ? spec.ColumnMappings.GetSourceColumnNames() : spec.ColumnMappings.GetTargetColumnNames();
		ValueComparisonOptions comparison = spec.ComparisonOptions ?? new ValueComparisonOptions();

		ulong fingerprint = 0;
		long rows = 0;
		using (var reader = await reading.GetTableReaderAsync(tableName, columns, columns.Select(reading.Expanded), null, options.GetMaxLength()))
		{
			var values = new object[reader.FieldCount];
			while (reader.Read())
			{
				reader.GetValues(values);
				fingerprint += BitConverter.ToUInt64(RowHashing.HashValues(values, comparison), 0);
				rows++;
			}
		}

		var validationTask = new ValidationTask(spec.SourceName, isSource, DataValidation.TableHash);
		validationTask.SetRowCount(rows);
		validationTask.SetDuration(unchecked((long)fingerprint));
		await writer.WriteValidationAsync(validationTask);
	}
}
