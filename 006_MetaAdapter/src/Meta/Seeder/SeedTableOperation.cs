/*
 * Bulk-loads one seeder table, then resets its identity counter, and returns a Result instead of
 * throwing.
 */
using Meta.Writer;
using System;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Util;
using Meta.Interfaces;

#pragma warning disable CS8632
namespace Meta.Seeder;

public static class SeedTableOperation
{
    #region methods

	public static async Task<Result> ExecuteAsync(IDatabase db, SeederTable table, bool isSource, CancellationToken cancellation)
	{
		try
		{
			var sourceColumns = table.Columns.Select(a => new Loader.LoaderColumnInfo
			{
				Name = a.Name,
				DataType = new SimpleDataType(a.DataType, ColumnType.Unknown),
				IsComputed = false,
				Incrementing = false
			}).ToArray();

			// When loading into the target, the target column names are expanded by db and typed
			// with TargetDataType. For the source, the target and source descriptors are the same
			// array. Column order matches SeedReader's ordinals.
			var settings = new BulkLoaderSettings
			{
				TableName = !isSource ? (table.TargetName ?? table.Name) : table.Name,
				SourceColumns = sourceColumns,

				// если таргет в этом объекте то таргетные колонки в этом месте 
				TargetColumns = !isSource ? table.Columns.Select(a =>
				new Loader.LoaderColumnInfo
				{
					Name = db.Expanded(a.TargetName ?? a.Name),
					DataType = new SimpleDataType(a.TargetDataType, ColumnType.Unknown),
					IsComputed = false,
					Incrementing = false
				}).ToArray() : sourceColumns
			};

			// The reset must follow the load, since it reads the highest key from the rows just
			// written; if the load fails, the reset is skipped.
			await db.NewBulkLoader(settings)
									.WriteToServer(new Reader.SeedReader(table, db.Engine.Type), cancellation);

			// reset identity if exists 
			await SeedIdentityResetOperation.ResetAsync(db, table, isSource);

			return Result.Successful;
		}
		catch (Exception ex)
		{
			// Any exception, including cancellation, becomes a failed Result.
			return Result.Failure(ex, "SeedTableOperation");
		}
	}

    #endregion
}
