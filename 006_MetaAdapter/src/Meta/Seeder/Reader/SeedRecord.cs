/*
 * Builds one row at a time into a reused array, asking each column for its boxed value at the
 * current row index for the engine.
 */
using Meta.Loader;
using System.Linq;
using System;

namespace Meta.Seeder.Reader;

public class SeedRecord
{
	#region fields

	private object[] values;
	private int recordIndex;
	private readonly SeederTable table;
	private readonly SeederTableColumn[] columns;
	private bool eof = false;
	private readonly EngineType engine;

	#endregion
	#region ctor
	internal SeedRecord(SeederTable table, EngineType engine)
	{
		this.table	 = table;
		this.columns = table.Columns.ToArray();
		Values		 = new object[columns.Length];
		this.engine  = engine;
	}

	#endregion
	#region prop

	internal object[] Values { get => values; private set => values = value; }
	public object GetValue(int ix) => Values[ix];

	#endregion
	#region methods

	internal bool AdvanceRow()
	{
		if (recordIndex >= table.Count || eof)
			return false;

		int index = recordIndex;

		for (int i = 0; i < columns.Length; i++)
		{
			var col = columns[i];

			// empty columns
			if (col.Count == 0)
			{
				// A column with no values gives DBNull on every row instead of ending the read.
				Values[i] = DBNull.Value;
				continue;
			}

			if (index < col.Count)
			{
				Values[i] = col.GetBoxed(index, engine);
			}
			else
			{
				// For example, with Count 5 and a column of 3 values, rows 0 to 2 are served; the
				// fourth call latches eof, and every later call returns false.
				eof		  = true;
				Values[i] = DBNull.Value;
			}
		}

		if (eof)
			return false;

		recordIndex++;
		return true;
	}

	#endregion
}
