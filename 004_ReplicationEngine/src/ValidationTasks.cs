/*
 * Checks a replicated table according to the spec's validation mode and writes the outcome through
 * the ChangeWriter. ValidateAsync picks the database and dispatches on the mode, and the
 * record-count path counts rows and stores the count in a ValidationTask.
 */
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using ReplicationEngine.Options;
using Util;

public static partial class ValidationTasks
{
	public static async Task<ResultTuple> ValidateAsync(WorkItemExecutor executor, ReplicationSpec spec, NameOptions options, ChangeWriter writer)
	{
		IDatabase database = spec.GetEnabled()
							 ? executor.GetDatabaseByAlias(spec.SourceName.DatabaseAlias)
							 : executor.CurrentDatabase;

		// None and RecordComparison do no work here. TableHash gets both the source-alias database
		// and the current one.
		Task validation = spec.GetDataValidation() switch
		{
			DataValidation.None => Task.CompletedTask,
			DataValidation.RecordCount => ValidateRecordCountAsync(spec, writer, options, database),
			DataValidation.TableHash => ValidateTableHashAsync(spec, writer, options, database
															   ,executor.GetDatabaseByAlias(spec.SourceName.DatabaseAlias)
															   ,executor.CurrentDatabase),
			DataValidation.RecordComparison => Task.CompletedTask,
		};

		await validation;
		return ResultTuple.Success;
	}

	private static async Task ValidateRecordCountAsync(ReplicationSpec spec, ChangeWriter writer, NameOptions options, IDatabase database)
	{
		// When enabled, it counts the source table in the source-alias database, otherwise the
		// target table in the current database. The task is keyed by SourceName either way.
		QualifiedName tableName = spec.GetEnabled() ? spec.SourceName : spec.GetTargetName();
		long recordCount = await database.GetTableRecordCountAsync(tableName, spec.Label, options.GetMaxLength());

		var validationTask = new ValidationTask(spec.SourceName, spec.GetEnabled(), DataValidation.RecordCount);
		validationTask.SetRowCount(recordCount);

		await writer.WriteValidationAsync(validationTask);
	}
}
