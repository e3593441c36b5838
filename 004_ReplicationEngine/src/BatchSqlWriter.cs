/*
 * Exports one table snapshot through its source database and writes row changes to a target
 * database in batches, alongside small holder types whose equality compares their type and fields.
 * TableExporter2.ExportAsync resolves the database for the snapshot's source table and rejects it
 * unless it is an export database that agrees to export. It then hands over the converted columns,
 * awaits the export, and fills the snapshot's transfer statistics for the reporter. BatchSqlWriter
 * takes rows from AddRow or AddSimpleRow and queues them until a statement or parameter limit is
 * reached. It then runs them as one parameterized batch or as one literal statement per row, and a
 * failed batch is rolled back and replayed row by row. Complete flushes the remaining rows,
 * reports fallback and truncation counts through MessageCallback and commits.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Model;
using MetaAdapter.Base.Import;
using MetaAdapter.Base.Model;
using Util;
using Util.Extensions;

/// <summary>
/// Holds one string. Two holders are equal when both report the same equality type and hold equal
/// text, so distinct instances with the same text compare equal and hash alike.
/// </summary>
public sealed class TextHolder : IEquatable<TextHolder>
{
	private string text;

	/// <summary>
	/// Used by Clone. The new holder shares the same string reference as the original.
	/// </summary>
	protected TextHolder(TextHolder original)
	{
		text = original.text;
	}

	public TextHolder()
	{
	}

	/// <summary>
	/// Equals requires both sides to return the same type here. Because the class is sealed, this
	/// is always TextHolder.
	/// </summary>
	protected Type GetEqualityContract()
	{
		return typeof(TextHolder);
	}

	public string GetText()
	{
		return text;
	}

	public void SetText(string value)
	{
		text = value;
	}

	/// <summary>
	/// Builds a header from resource fragments, then the members, then a closing brace. The space
	/// before the brace is always added because PrintMembers always returns true.
	/// </summary>
	public override string ToString()
	{
		System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(ResourceStrings.GetString(-1948836919));
		stringBuilder.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(stringBuilder))
		{
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool PrintMembers(System.Text.StringBuilder builder)
	{
		// Throws InsufficientExecutionStackException when the stack is close to exhausted, instead
		// of overflowing while members are printed.
		System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(ResourceStrings.GetString(-1948836884));
		builder.Append(GetText());
		return true;
	}

	public static bool operator !=(TextHolder left, TextHolder right)
	{
		return !(left == right);
	}

	public static bool operator ==(TextHolder left, TextHolder right)
	{
		// Two nulls are equal through ReferenceEquals. A null left side with a non-null right side
		// is unequal, and Equals is never called on null.
		return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
	}

	public override int GetHashCode()
	{
		// Combines the equality type's hash with the text's hash. A null text hashes to zero
		// through the default comparer, so holders without text still hash consistently.
		return EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(text);
	}

	public override bool Equals(object obj)
	{
		return Equals(obj as TextHolder);
	}

	public bool Equals(TextHolder other)
	{
		// A same-reference check short-circuits first. Otherwise the other holder must be
		// non-null, report the same equality type and hold text equal under ordinal string
		// equality.
		return ReferenceEquals(this, other) || (other is not null && GetEqualityContract() == other.GetEqualityContract() && EqualityComparer<string>.Default.Equals(text, other.text));
	}

	public TextHolder Clone()
	{
		return new TextHolder(this);
	}
}

/// <summary>
/// Wraps an array of table sizes. Equality and hashing use the default array comparer, which
/// compares array references, so two lists whose arrays hold the same elements are equal only if
/// they share one array.
/// </summary>
public sealed class TableSizeList : IEquatable<TableSizeList>
{
	private TableSizeInformation[] sizes;

	/// <summary>
	/// Stores the caller's array as given, so later changes to its elements show through GetSizes.
	/// </summary>
	public TableSizeList(TableSizeInformation[] sizes)
	{
		this.sizes = sizes;
	}

	protected TableSizeList(TableSizeList original)
	{
		// Clone uses this constructor, so the clone and the original share one array.
		sizes = original.sizes;
	}

	protected Type GetEqualityContract()
	{
		return typeof(TableSizeList);
	}

	public TableSizeInformation[] GetSizes()
	{
		return sizes;
	}

	public void SetSizes(TableSizeInformation[] value)
	{
		sizes = value;
	}

	public override string ToString()
	{
		System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(ResourceStrings.GetString(-1948799092));
		stringBuilder.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(stringBuilder))
		{
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool PrintMembers(System.Text.StringBuilder builder)
	{
		System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(ResourceStrings.GetString(-1948799067));
		builder.Append(GetSizes());
		return true;
	}

	public static bool operator !=(TableSizeList left, TableSizeList right)
	{
		return !(left == right);
	}

	public static bool operator ==(TableSizeList left, TableSizeList right)
	{
		return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
	}

	public override int GetHashCode()
	{
		return EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<TableSizeInformation[]>.Default.GetHashCode(sizes);
	}

	public override bool Equals(object obj)
	{
		return Equals(obj as TableSizeList);
	}

	public bool Equals(TableSizeList other)
	{
		return ReferenceEquals(this, other) || (other is not null && GetEqualityContract() == other.GetEqualityContract() && EqualityComparer<TableSizeInformation[]>.Default.Equals(sizes, other.sizes));
	}

	public TableSizeList Clone()
	{
		return new TableSizeList(this);
	}

	public void Deconstruct(out TableSizeInformation[] sizes)
	{
		sizes = GetSizes();
	}
}

/// <summary>
/// Pairs a qualified name model with a name. Two targets are equal only when both parts are equal
/// under their default comparers.
/// </summary>
internal sealed class TableTarget : IEquatable<TableTarget>
{
	private QualifiedNameModel nameModel;
	private string name;

	public TableTarget(QualifiedNameModel nameModel, string name)
	{
		this.nameModel = nameModel;
		this.name = name;
	}

	protected TableTarget(TableTarget original)
	{
		nameModel = original.nameModel;
		name = original.name;
	}

	protected Type GetEqualityContract()
	{
		return typeof(TableTarget);
	}

	public QualifiedNameModel GetNameModel()
	{
		return nameModel;
	}

	public void SetNameModel(QualifiedNameModel value)
	{
		nameModel = value;
	}

	public string GetName()
	{
		return name;
	}

	public void SetName(string value)
	{
		name = value;
	}

	public override string ToString()
	{
		System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(ResourceStrings.GetString(-1948839539));
		stringBuilder.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(stringBuilder))
		{
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool PrintMembers(System.Text.StringBuilder builder)
	{
		System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(ResourceStrings.GetString(-1948839159));
		builder.Append(GetNameModel());
		builder.Append(ResourceStrings.GetString(-1948837467));
		builder.Append(GetName());
		return true;
	}

	public static bool operator !=(TableTarget left, TableTarget right)
	{
		return !(left == right);
	}

	public static bool operator ==(TableTarget left, TableTarget right)
	{
		return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
	}

	public override int GetHashCode()
	{
		// Folds three hashes in a fixed order: equality type, then name model, then name.
		// Reordering the terms would change every hash value.
		return ((EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<QualifiedNameModel>.Default.GetHashCode(nameModel)) * -1521134295 + EqualityComparer<string>.Default.GetHashCode(name));
	}

	public override bool Equals(object obj)
	{
		return Equals(obj as TableTarget);
	}

	public bool Equals(TableTarget other)
	{
		return ReferenceEquals(this, other) || (other is not null && GetEqualityContract() == other.GetEqualityContract() && EqualityComparer<QualifiedNameModel>.Default.Equals(nameModel, other.nameModel) && EqualityComparer<string>.Default.Equals(name, other.name));
	}

	public TableTarget Clone()
	{
		return new TableTarget(this);
	}

	public void Deconstruct(out QualifiedNameModel nameModel, out string name)
	{
		nameModel = GetNameModel();
		name = GetName();
	}
}

public static class TableExporter2
{
	/// <summary>
	/// The stopwatch starts before the database lookup, so TimeTotalMs covers column conversion and
	/// the awaited export as well as the lookup.
	/// </summary>
	public static async Task<ResultTuple> ExportAsync(WorkItemExecutor databaseProvider, TableSnapshot tableModel, NameOptions nameOptions, ChangeWriter reporter)
	{
		System.Diagnostics.Stopwatch stopwatch = System.Diagnostics.Stopwatch.StartNew();
		QualifiedName sourceTableName = tableModel.GetStorageLocation().SourceTableName;
		IDatabase database = databaseProvider.GetDatabaseFor(sourceTableName);
		// A database that is not an export database, or one whose ShouldExport is false, yields a
		// failure naming the table and its database alias. No statistics are reported on this
		// path.
		if (database is not IExportDatabase exportDatabase || !exportDatabase.ShouldExport)
		{
			return ResultTuple.Failure($"{ResourceStrings.GetString(-1948795149)}{sourceTableName}{ResourceStrings.GetString(-1948843450)}{sourceTableName.DatabaseAlias}{ResourceStrings.GetString(-1948843510)}", ResourceStrings.GetString(-1948843051));
		}
		// Select is lazy, so columns are converted only when ExportTable enumerates them, using
		// the database captured by ConvertColumn.
		IEnumerable<TableColumn> columns = System.Linq.Enumerable.Select<MetaAdapter.Base.Model.ColumnModel, TableColumn>(tableModel.GetColumns(), ConvertColumn);
		ResultTuple stageResult = await exportDatabase.ExportTable(sourceTableName, tableModel.GetTableName(), columns, tableModel.GetTimestamp(), tableModel.GetTemperature(), tableModel.Label);
		// Runs whenever ExportTable returns, whatever stageResult holds. If the awaited call
		// throws, no statistics are reported.
		ReportCompletion();
		return stageResult;

		// Creates a fresh column for the source database's engine and lets the column model fill
		// it through FromModel.
		TableColumn ConvertColumn(MetaAdapter.Base.Model.ColumnModel column)
		{
			return column.FromModel(MetaAdapter.Creator.NewColumn(database.Engine, ResourceStrings.GetString(-1948802776)));
		}

		// The snapshot's storage location serves as its statistics object. Processed counts are
		// set equal to the totals, so a table with RecordsTotal 5000 reports RecordsProcessed
		// 5000, along with the elapsed milliseconds and the executor's work item number.
		void ReportCompletion()
		{
			TransferStatistics statistics = tableModel.GetStorageLocation();
			statistics.WorkItemId = databaseProvider.GetWorkItemNumber();
			statistics.BytesProcessed = statistics.BytesTotal;
			statistics.RecordsProcessed = statistics.RecordsTotal;
			statistics.TimeTotalMs = stopwatch.ElapsedMilliseconds;
			reporter.WriteStartingAsync(statistics);
		}
	}
}

/// <summary>
/// Holds one import settings object. Equality uses the settings' default comparer, and a clone
/// shares the same settings reference.
/// </summary>
public sealed class ImportSettingsHolder : IEquatable<ImportSettingsHolder>
{
	private DataImportSettings settings;

	protected ImportSettingsHolder(ImportSettingsHolder original)
	{
		settings = original.settings;
	}

	public ImportSettingsHolder()
	{
	}

	protected Type GetEqualityContract()
	{
		return typeof(ImportSettingsHolder);
	}

	public DataImportSettings GetSettings()
	{
		return settings;
	}

	public void SetSettings(DataImportSettings value)
	{
		settings = value;
	}

	public override string ToString()
	{
		System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(ResourceStrings.GetString(-1948835943));
		stringBuilder.Append(ResourceStrings.GetString(-1948799053));
		if (PrintMembers(stringBuilder))
		{
			stringBuilder.Append(' ');
		}
		stringBuilder.Append('}');
		return stringBuilder.ToString();
	}

	protected bool PrintMembers(System.Text.StringBuilder builder)
	{
		System.Runtime.CompilerServices.RuntimeHelpers.EnsureSufficientExecutionStack();
		builder.Append(ResourceStrings.GetString(-1948835966));
		builder.Append(GetSettings());
		return true;
	}

	public static bool operator !=(ImportSettingsHolder left, ImportSettingsHolder right)
	{
		return !(left == right);
	}

	public static bool operator ==(ImportSettingsHolder left, ImportSettingsHolder right)
	{
		return ReferenceEquals(left, right) || (left is not null && left.Equals(right));
	}

	public override int GetHashCode()
	{
		return EqualityComparer<Type>.Default.GetHashCode(GetEqualityContract()) * -1521134295 + EqualityComparer<DataImportSettings>.Default.GetHashCode(settings);
	}

	public override bool Equals(object obj)
	{
		return Equals(obj as ImportSettingsHolder);
	}

	public bool Equals(ImportSettingsHolder other)
	{
		return ReferenceEquals(this, other) || (other is not null && GetEqualityContract() == other.GetEqualityContract() && EqualityComparer<DataImportSettings>.Default.Equals(settings, other.settings));
	}

	public ImportSettingsHolder Clone()
	{
		return new ImportSettingsHolder(this);
	}
}

/// <summary>
/// Collects row changes and executes them against one database. sqlBuilder and parameters are
/// reused by every build step, so calls must not overlap. Rows, bytes and the failed flag
/// accumulate for the writer's whole life and are never reset.
/// </summary>
public sealed class BatchSqlWriter
{
	private readonly IDatabase database;

	private readonly LoaderColumnInfo[] columns;

	/// <summary>
	/// Positions of the key columns in a full row. They drive both the values taken from each row
	/// and the comparisons appended after the set columns.
	/// </summary>
	private readonly int[] keyIndexes;

	private readonly string expandedTableName;

	private readonly bool useParameters;

	private readonly System.Text.StringBuilder sqlBuilder;

	private readonly System.Collections.Generic.List<CommandParameter> parameters;

	/// <summary>
	/// Rows queued since the last flush. Flush empties this list even when execution throws.
	/// </summary>
	private readonly System.Collections.Generic.List<BatchRow> pendingRows;

	/// <summary>
	/// At least 1. It is forced to 1 when parameters are not used, so literal rows are flushed one
	/// at a time.
	/// </summary>
	private readonly int maxBatchStatements;

	private readonly int maxBatchParameters;

	/// <summary>
	/// Estimate of the parameters the queued rows may need: set columns plus key columns per row,
	/// counted even for values that later become literals.
	/// </summary>
	private int pendingParameterCount;

	/// <summary>
	/// Only the first failed batch sends a message, so a table with many failing batches reports it
	/// once.
	/// </summary>
	private bool batchFailureReported;

	/// <summary>
	/// Only the first parameterized batch of the writer's life sends a sample statement to
	/// StatementCallback.
	/// </summary>
	private bool sampleLogged;

	/// <summary>
	/// Rows whose parameterized retry failed and whose literal retry then succeeded.
	/// </summary>
	private int fallbackRowCount;

	private int truncatedValueCount;

	private int timeout;

	private bool dryRun;

	private bool useTransactions;

	private System.Threading.CancellationToken cancellationToken;

	private System.Action<string> statementCallback;

	private System.Action<string> messageCallback;

	private System.Action<System.Exception> errorCallback;

	private long rowCount;

	private long bytesWritten;

	private bool failed;

	/// <summary>
	/// Parameters are used only when they are not disabled and at least one column type is
	/// parameterized by this database. The batch limits are clamped to at least 1, so a
	/// DmlBatchStatements of 0 still gives one statement per flush.
	/// </summary>
	public BatchSqlWriter(IDatabase database, QualifiedName tableName, LoaderColumnInfo[] columns, int[] keyIndexes, bool disableParameters = false)
	{
		sqlBuilder = new System.Text.StringBuilder(2048);
		parameters = new System.Collections.Generic.List<CommandParameter>();
		pendingRows = new System.Collections.Generic.List<BatchRow>();
		this.database = database;
		this.columns = columns;
		this.keyIndexes = keyIndexes;
		expandedTableName = database.Expanded(tableName);
		useParameters = !disableParameters && System.Linq.Enumerable.Any<LoaderColumnInfo>(columns, (LoaderColumnInfo s) => database.UseParameterizedDml(s.DataType.Type));
		maxBatchStatements = (useParameters ? System.Math.Max(1, database.DmlBatchStatements) : 1);
		maxBatchParameters = System.Math.Max(1, database.DmlBatchMaxParameters);
	}

	public int GetTimeout()
	{
		return timeout;
	}

	public void SetTimeout(int value)
	{
		timeout = value;
	}

	public bool GetDryRun()
	{
		return dryRun;
	}

	public void SetDryRun(bool value)
	{
		dryRun = value;
	}

	public bool GetUseTransactions()
	{
		return useTransactions;
	}

	public void SetUseTransactions(bool value)
	{
		useTransactions = value;
	}

	public System.Threading.CancellationToken GetCancellationToken()
	{
		return cancellationToken;
	}

	public void SetCancellationToken(System.Threading.CancellationToken value)
	{
		cancellationToken = value;
	}

	public System.Action<string> StatementCallback
	{
		get
		{
			return statementCallback;
		}
		set
		{
			statementCallback = value;
		}
	}

	public System.Action<string> MessageCallback
	{
		get
		{
			return messageCallback;
		}
		set
		{
			messageCallback = value;
		}
	}

	public System.Action<System.Exception> ErrorCallback
	{
		get
		{
			return errorCallback;
		}
		set
		{
			errorCallback = value;
		}
	}

	public long GetRowCount()
	{
		return rowCount;
	}

	private void SetRowCount(long value)
	{
		rowCount = value;
	}

	public long GetBytesWritten()
	{
		return bytesWritten;
	}

	private void SetBytesWritten(long value)
	{
		bytesWritten = value;
	}

	public bool GetFailed()
	{
		return failed;
	}

	private void SetFailed(bool value)
	{
		failed = value;
	}

	/// <summary>
	/// Copies the new values of the set columns into an array aligned with setColumnIndexes. For
	/// example, indexes {2,4} give {newRow[2], newRow[4]}. Key values come from oldRow, so the
	/// comparison matches the row as it was before the change.
	/// </summary>
	public void AddRow(int[] setColumnIndexes, object[] newRow, object[] oldRow)
	{
		object[] array = new object[setColumnIndexes.Length];
		for (int i = 0; i < setColumnIndexes.Length; i++)
		{
			array[i] = newRow[setColumnIndexes[i]];
		}
		BatchRow row = new BatchRow(setColumnIndexes, array, SelectKeyValues(oldRow));
		Enqueue(in row);
	}

	/// <summary>
	/// Queues a row with no set columns, which makes AppendStatement use its keys-only statement
	/// form. The key values come from the given row.
	/// </summary>
	public void AddSimpleRow(object[] row)
	{
		BatchRow batchRow = new BatchRow(System.Array.Empty<int>(), System.Array.Empty<object>(), SelectKeyValues(row));
		Enqueue(in batchRow);
	}

	/// <summary>
	/// If cancellation was requested, the queued rows are not flushed. The messages and the commit
	/// still follow.
	/// </summary>
	public void Complete()
	{
		if (!GetCancellationToken().IsCancellationRequested)
		{
			Flush();
		}
		if (fallbackRowCount > 0)
		{
			System.Action<string> callback = MessageCallback;
			if (callback != null)
			{
				callback($"{fallbackRowCount}{ResourceStrings.GetString(-1948792210)}{expandedTableName}{ResourceStrings.GetString(-1948792307)}");
			}
		}
		if (truncatedValueCount > 0)
		{
			System.Action<string> callback2 = MessageCallback;
			if (callback2 != null)
			{
				callback2($"{truncatedValueCount}{ResourceStrings.GetString(-1948791852)}{expandedTableName}{ResourceStrings.GetString(-1948791907)}");
			}
		}
		database.TransactionCommit();
	}

	/// <summary>
	/// The result is ordered like keyIndexes, so WhereValues[j] belongs to columns[keyIndexes[j]].
	/// </summary>
	private object[] SelectKeyValues(object[] row)
	{
		object[] array = new object[keyIndexes.Length];
		for (int i = 0; i < keyIndexes.Length; i++)
		{
			array[i] = row[keyIndexes[i]];
		}
		return array;
	}

	/// <summary>
	/// Flushes when either limit is reached. For example, with maxBatchParameters 100, three set
	/// columns and two keys, each row adds 5, and the 20th row reaches 100 and triggers a flush.
	/// </summary>
	private void Enqueue(in BatchRow row)
	{
		pendingRows.Add(row);
		pendingParameterCount += row.GetIndexes().Length + keyIndexes.Length;
		if (pendingRows.Count >= maxBatchStatements || pendingParameterCount >= maxBatchParameters)
		{
			Flush();
		}
	}

	/// <summary>
	/// Does nothing on an empty queue. The finally block clears the queue even when execution
	/// throws, so no row is run again by a later flush.
	/// </summary>
	private void Flush()
	{
		if (pendingRows.Count == 0)
		{
			return;
		}
		try
		{
			if (useParameters)
			{
				ExecuteBatch();
			}
			else
			{
				ExecuteRowsIndividually();
			}
		}
		finally
		{
			pendingRows.Clear();
			pendingParameterCount = 0;
		}
	}

	/// <summary>
	/// Joins the queued statements with a separator fragment. Parameter numbers continue across
	/// rows because AppendValue numbers from the list's current count: a first row using 0 to 4 is
	/// followed by a second starting at 5.
	/// </summary>
	private void ExecuteBatch()
	{
		sqlBuilder.Clear();
		parameters.Clear();
		foreach (BatchRow current in pendingRows)
		{
			if (sqlBuilder.Length > 0)
			{
				sqlBuilder.Append(ResourceStrings.GetString(-1948792060));
			}
			AppendStatement(in current, parameters);
			if (sampleLogged)
			{
				continue;
			}
			sampleLogged = true;
			System.Action<string> callback = StatementCallback;
			if (callback != null)
			{
				// At this point the builder holds only the first statement, so the sample shows a
				// single row.
				callback($"{ResourceStrings.GetString(-1948792002)}{sqlBuilder}");
			}
		}
		string text = sqlBuilder.ToString();
		// A dry run counts the rows but executes nothing and adds no bytes.
		if (GetDryRun())
		{
			SetRowCount(GetRowCount() + pendingRows.Count);
			return;
		}
		// Null is passed when every value was written as a literal.
		CommandParameter[] cmdParameters = ((parameters.Count > 0) ? parameters.ToArray() : null);
		// A single-statement batch is not wrapped in an explicit transaction, even when
		// transactions are enabled.
		bool flag = GetUseTransactions() && pendingRows.Count > 1;
		try
		{
			if (flag)
			{
				database.TransactionBegin();
			}
			database.ExecuteSql(text, cmdParameters, GetTimeout());
			if (flag)
			{
				database.TransactionCommit();
			}
			// Counts the characters of the SQL text, not encoded bytes. Both counters advance only
			// after a successful execution.
			SetBytesWritten(GetBytesWritten() + text.Length);
			SetRowCount(GetRowCount() + pendingRows.Count);
		}
		catch (System.Exception ex)
		{
			if (!batchFailureReported)
			{
				batchFailureReported = true;
				MessageCallback?.Invoke(ResourceStrings.GetString(-1948792612) + expandedTableName + ResourceStrings.GetString(-1948792583) + ex.Message);
			}
			// Rolls back before replaying the batch, so rows from the failed batch are not half
			// applied when each one is retried on its own.
			database.TransactionRollback();
			foreach (BatchRow current2 in pendingRows)
			{
				ExecuteRowWithFallback(in current2);
			}
		}
	}

	/// <summary>
	/// Retries one row in two stages. It first uses parameters, then, only if that attempt built
	/// any parameters, uses literals. When the first attempt used no parameters, the literal form
	/// would be the same statement, so the error is reported at once. Errors while building the
	/// statement are caught too.
	/// </summary>
	private void ExecuteRowWithFallback(in BatchRow row)
	{
		try
		{
			sqlBuilder.Clear();
			parameters.Clear();
			AppendStatement(in row, parameters);
			string sql = sqlBuilder.ToString();
			database.ExecuteSql(sql, (parameters.Count > 0) ? parameters.ToArray() : null, GetTimeout());
			SetBytesWritten(GetBytesWritten() + sql.Length);
			long num = GetRowCount();
			SetRowCount(num + 1);
			return;
		}
		catch (System.Exception ex)
		{
			if (parameters.Count == 0)
			{
				ReportError(ex);
				return;
			}
		}
		try
		{
			sqlBuilder.Clear();
			// Passing null forces AppendValue down its literal path for every value. Each such
			// statement is shown through StatementCallback.
			AppendStatement(in row, null);
			string text = sqlBuilder.ToString();
			StatementCallback?.Invoke(text);
			database.ExecuteSql(text, null, GetTimeout());
			SetBytesWritten(GetBytesWritten() + text.Length);
			long num = GetRowCount();
			SetRowCount(num + 1);
			// Counts only rows that needed the literal retry to succeed. Complete reports this
			// total.
			fallbackRowCount++;
		}
		catch (System.Exception ex2)
		{
			ReportError(ex2);
		}
	}

	/// <summary>
	/// Runs each queued row as a literal statement. A failing row is reported and the loop goes on.
	/// In a dry run, rows are still shown and counted but not executed. A transaction is started
	/// only when transactions are enabled and none is open.
	/// </summary>
	private void ExecuteRowsIndividually()
	{
		foreach (BatchRow item in pendingRows)
		{
			try
			{
				sqlBuilder.Clear();
				AppendStatement(in item, null);
				string text = sqlBuilder.ToString();
				StatementCallback?.Invoke(text);
				if (!GetDryRun())
				{
					if (GetUseTransactions() && !database.TransactionExists)
					{
						database.TransactionBegin();
					}
					database.ExecuteSql(text, null, GetTimeout());
					SetBytesWritten(GetBytesWritten() + text.Length);
				}
				long num = GetRowCount();
				SetRowCount(num + 1);
				// rowCount is cumulative across flushes, so this fires each time the writer's
				// total reaches a multiple of 10000, such as 10000 or 20000, while a transaction
				// exists.
				if (database.TransactionExists && GetRowCount() % 10000 == 0L)
				{
					database.TransactionCommit();
				}
			}
			catch (System.Exception ex)
			{
				ReportError(ex);
			}
		}
	}

	/// <summary>
	/// Marks the writer as failed for good. Later rows are still attempted.
	/// </summary>
	private void ReportError(System.Exception exception)
	{
		ErrorCallback?.Invoke(exception);
		SetFailed(true);
	}

	/// <summary>
	/// Emits one of two statement shapes: set columns with values, in the order of
	/// row.GetIndexes(), when any exist, or the keys-only form otherwise. Either way, a
	/// key-comparison section follows, with one comparison per key in keyIndexes order.
	/// </summary>
	private void AppendStatement(in BatchRow row, System.Collections.Generic.List<CommandParameter> commandParameters)
	{
		if (row.GetIndexes().Length != 0)
		{
			sqlBuilder.Append(ResourceStrings.GetString(-1948792698)).Append(expandedTableName).Append(ResourceStrings.GetString(-1948792652));
			for (int i = 0; i < row.GetIndexes().Length; i++)
			{
				if (i > 0)
				{
					sqlBuilder.Append(ResourceStrings.GetString(-1948807396));
				}
				LoaderColumnInfo loaderColumnInfo = columns[row.GetIndexes()[i]];
				sqlBuilder.Append(database.Expanded(loaderColumnInfo.Name)).Append(ResourceStrings.GetString(-1948804417));
				AppendValue(loaderColumnInfo, row.SetValues[i], commandParameters);
			}
		}
		else
		{
			sqlBuilder.Append(ResourceStrings.GetString(-1948792664)).Append(expandedTableName);
		}
		sqlBuilder.Append(ResourceStrings.GetString(-1948792741));
		for (int j = 0; j < keyIndexes.Length; j++)
		{
			if (j > 0)
			{
				sqlBuilder.Append(ResourceStrings.GetString(-1948792759));
			}
			LoaderColumnInfo loaderColumnInfo2 = columns[keyIndexes[j]];
			sqlBuilder.Append(database.Expanded(loaderColumnInfo2.Name));
			object value = row.WhereValues[j];
			// A null or DBNull key gets its own fragment instead of the equals fragment and a
			// value, so no literal or parameter is emitted for it.
			if (value.IsDbNull())
			{
				sqlBuilder.Append(ResourceStrings.GetString(-1948792707));
				continue;
			}
			sqlBuilder.Append(ResourceStrings.GetString(-1948804417));
			AppendValue(loaderColumnInfo2, value, commandParameters);
		}
	}

	/// <summary>
	/// Writes a literal when no parameter list is given, the value is null or DBNull, or the column
	/// type is not parameterized. Truncation is counted before the literal is formatted.
	/// </summary>
	private void AppendValue(LoaderColumnInfo column, object value, System.Collections.Generic.List<CommandParameter> commandParameters)
	{
		if (commandParameters == null || value.IsDbNull() || !database.UseParameterizedDml(column.DataType.Type))
		{
			if (database.SqlValueTruncates(column.DataType, value))
			{
				truncatedValueCount++;
			}
			sqlBuilder.Append(database.SqlValue(column.DataType, column.NotNull, value));
			return;
		}
		// The placeholder and the parameter name use the same number, the list's count before the
		// add. With 3 parameters already present, both use 3, which keeps them paired.
		int count = commandParameters.Count;
		sqlBuilder.Append(database.ParameterPlaceholder(count));
		commandParameters.Add(new CommandParameter(database.ParameterName(count), value, column.DataType.Type));
	}

	/// <summary>
	/// One queued change: positions of the set columns, their new values aligned with those
	/// positions, and key values aligned with keyIndexes. Equality compares the three array
	/// references, not their contents.
	/// </summary>
	private struct BatchRow : System.IEquatable<BatchRow>
	{
		private int[] indexes;

		private readonly object[] setValues;

		private readonly object[] whereValues;

		public BatchRow(int[] indexes, object[] setValues, object[] whereValues)
		{
			this.indexes = indexes;
			this.setValues = setValues;
			this.whereValues = whereValues;
		}

		public int[] GetIndexes()
		{
			return indexes;
		}

		public void SetIndexes(int[] value)
		{
			indexes = value;
		}

		/// <summary>
		/// The constructor assigns the fields directly. The init accessors also allow the values to
		/// be set from an object initializer.
		/// </summary>
		public object[] SetValues
		{
			readonly get
			{
				return setValues;
			}
			init
			{
				setValues = value;
			}
		}

		public object[] WhereValues
		{
			readonly get
			{
				return whereValues;
			}
			init
			{
				whereValues = value;
			}
		}

		public override string ToString()
		{
			System.Text.StringBuilder stringBuilder = new System.Text.StringBuilder(ResourceStrings.GetString(-1948792136));
			stringBuilder.Append(ResourceStrings.GetString(-1948799053));
			if (PrintMembers(stringBuilder))
			{
				stringBuilder.Append(' ');
			}
			stringBuilder.Append('}');
			return stringBuilder.ToString();
		}

		private bool PrintMembers(System.Text.StringBuilder builder)
		{
			builder.Append(ResourceStrings.GetString(-1948792152));
			builder.Append((object)GetIndexes());
			builder.Append(ResourceStrings.GetString(-1948792236));
			builder.Append((object)SetValues);
			builder.Append(ResourceStrings.GetString(-1948792255));
			builder.Append((object)WhereValues);
			return true;
		}

		public static bool operator !=(BatchRow left, BatchRow right)
		{
			return !(left == right);
		}

		public static bool operator ==(BatchRow left, BatchRow right)
		{
			return left.Equals(right);
		}

		public override int GetHashCode()
		{
			return (EqualityComparer<int[]>.Default.GetHashCode(indexes) * -1521134295 + EqualityComparer<object[]>.Default.GetHashCode(setValues)) * -1521134295 + EqualityComparer<object[]>.Default.GetHashCode(whereValues);
		}

		public override bool Equals(object obj)
		{
			return obj is BatchRow other && Equals(other);
		}

		public bool Equals(BatchRow other)
		{
			return EqualityComparer<int[]>.Default.Equals(indexes, other.indexes) && EqualityComparer<object[]>.Default.Equals(setValues, other.setValues) && EqualityComparer<object[]>.Default.Equals(whereValues, other.whereValues);
		}

		public void Deconstruct(out int[] indexes, out object[] setValues, out object[] whereValues)
		{
			indexes = GetIndexes();
			setValues = SetValues;
			whereValues = WhereValues;
		}
	}
}
