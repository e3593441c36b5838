/*
 * Serves pages of diff rows. FetchRange seeks the reader to startIndex, reads up to count records,
 * and wraps each field of the shared diffRow cache according to mode.
 */
using System.Collections.Generic;
using ReplicationEngine.Diff;
using ReplicationEngine.Options;

namespace FullConvert.ViewModels;

public class DiffRowViewModelProvider : PageSource<DiffRowViewModel>
{
	private DiffDataReader reader;
	DiffMode mode;
	private readonly RowSerializer diffRow;
	private readonly ValueComparisonOptions options;

	public DiffRowViewModelProvider(DiffDataReader reader, DiffMode mode)
	{
		this.reader = reader;
		this.mode = mode;
		diffRow = this.reader.GetBuffer();
		options = this.reader.GetMetadata().ComparisonOptions;
	}

	public int FetchCount() => (int)reader.GetTotalRows();

	/// <summary>
	/// Returns fewer rows than count when the reader runs out. In changed mode the current values are
	/// passed as A and the other values as B, both compared with the same column type. Other modes
	/// give rows with no values.
	/// </summary>
	public IList<DiffRowViewModel> FetchRange(int startIndex, int count)
	{
		var entries = new List<DiffRowViewModel>(count);
		reader.SkipTo(startIndex);

		for (int i = 0; i < count; i++)
		{
			if (!reader.Read())
			{
				break;
			}
			var row = new DiffRowViewModel();

			for (int c = 0; c < reader.FieldCount; c++)
			{
				switch (mode)
				{
					case DiffMode.Deleted:
					row.AddValue(new DiffRowValueViewModel(mode, diffRow.OtherValues[c]));
					continue;
					case DiffMode.Added:
					row.AddValue(new DiffRowValueViewModel(mode, diffRow.CurrentValues[c]));
					continue;
					case DiffMode.Changed:
					break;
					default:
					continue;
				}
				var type = diffRow.GetColumnTypes()[c];
				row.AddValue(new DiffRowValueViewModel(diffRow.CurrentValues[c], diffRow.OtherValues[c], 
					type, type, options));
			}
			entries.Add(row);
		}
		return entries;
	}
}
