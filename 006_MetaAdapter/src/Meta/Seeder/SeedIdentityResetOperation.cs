/*
 * After a load, moves the identity counter of the table's first incrementing column past the
 * highest stored value, on PostgreSQL and Oracle only; other engines are left untouched. When
 * writing to the target, the target table and column names are used, falling back to the source
 * names.
 */
using Meta.Interfaces;
using System;
using System.Linq;
using System.Threading.Tasks;
using Util.Extensions;

namespace Meta.Seeder;
#pragma warning disable CS8632

public static class SeedIdentityResetOperation
{
	#region methods
	public static async Task ResetAsync(IDatabase db, SeederTable table, bool isSource)
	{
		if (db.Engine.Type.IsPostgresEngine() || db.Engine.Type.IsOracleEngine())
		{
			var input = table.Columns.FirstOrDefault(v => v.IsIncrementing);
			if (input != null)
			{
				var name = isSource ? table.Name : table.TargetName ?? table.Name;
				var id	 = isSource ? input.Name : input.TargetName ?? input.Name;
				if (db.Engine.Type.IsPostgresEngine())
				{
					await ResetPostgresAsync(db, name, id);
				}
				else if (db.Engine.Type.IsOracleEngine())
				{
					await ResetOracleAsync(db, name, id);
				}
			}
		}
	}

	public static async Task ResetPostgresAsync(IDatabase db, QualifiedName tableName, string columnName)
	{
		if (db.Engine.Type.IsPostgresEngine() && db.MajorVersion < 9)
			return;

		string col = db.Expanded(columnName);
		string tab = db.Expanded(tableName);

		string selectMaxValue = $"""select max("{col}") from {tab}""";
		var v = await db.ExecuteScalarAsync(selectMaxValue);
		long max = v.IsDbNull() ? 1 : Convert.ToInt64(v) + 1;

		// If the highest id is 42, setval is called with 42 and is_called true, so the next value
		// is 43. On an empty table the aggregate still yields one row, and setval with 1 and false
		// makes the next value 1.
		string resetIdentity = $"""
			SELECT setval(pg_get_serial_sequence('{tab}', '{col}'),
				coalesce(max("{col}"), {max}), 
				max("{col}") is not null) 
				from {tab};
			""";

		await db.ExecuteSqlSafeAsync(resetIdentity);
	}

	public static async Task ResetOracleAsync(IDatabase db, QualifiedName tableName, string columnName)
	{
		string col = db.Expanded(columnName);
		string tab = db.Expanded(tableName);

		string selectMaxValue = $"""select max("{col}") from {tab}""";
		var v = await db.ExecuteScalarAsync(selectMaxValue);
		long max = v.IsDbNull() ? 1 : Convert.ToInt64(v) + 1;

		// The identity restarts at the computed value: a highest id of 42 restarts at 43, and an
		// empty table restarts at 1.
		string resetIdentity = $"""
ALTER TABLE {tab} MODIFY "{col}" GENERATED ALWAYS AS IDENTITY (START WITH {max});
""";

		await db.ExecuteSqlSafeAsync(resetIdentity);
	}

	#endregion
}
