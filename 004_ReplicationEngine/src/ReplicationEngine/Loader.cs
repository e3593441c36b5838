/*
 * Loads rows from a TransformingReader into one target table, choosing among bulk copy, generated
 * SQL statements and direct table writers according to the LoadMode. The constructor reads engine
 * limits that cap rows and characters per statement. Execute runs SetUp, opens the connection and
 * transaction, streams the rows, and then always runs the after-load SQL, cleanup, commit and a
 * final progress report. All paths write record counts into the shared TransferStatistics. A timer
 * also reads those counts periodically for progress reporting.
 */
using System.Data;
using System.Diagnostics;
using System.Runtime.CompilerServices;
using System.Runtime.ExceptionServices;
using System.Text;
using Meta;
using Meta.Interfaces;
using Meta.Loader;
using Meta.Writer;
using MetaAdapter.Base.Readers;
using Util;
using Util.Extensions;
using Timer = System.Threading.Timer;
using Helper = Util.Helper;

namespace ReplicationEngine;

public class Loader : global::System.IAsyncDisposable
{
    private readonly IDatabase targetDb;
    private readonly EngineType targetEngineType;
    private readonly QualifiedName tableName;
    private readonly LoaderColumnMappingSet mapping;
    /// <summary>
    /// Holds the statement being built for the current chunk. It is cleared after every flush, and
    /// its text goes into a failed Result when loading throws.
    /// </summary>
    private readonly StringBuilder statement = new (2048);
    private readonly LoaderColumnInfo[] targetColumns;
    private readonly ColumnType[] targetColumnTypes;
    private readonly bool[] targetNotNulls;
    private readonly Stopwatch watch = Stopwatch.StartNew();
    private readonly DirectTableWriterInfo? writerInfo;
    private readonly LoaderRow row;
    /// <summary>
    /// Shared with the caller when one is passed in. Record counts, bytes, elapsed time and the
    /// final Result are all written here.
    /// </summary>
    private readonly TransferStatistics _status;
    private readonly object progressLock = new ();
    private readonly bool dryRun;

    private readonly Timer reportTimer;
    /// <summary>
    /// When greater than 1, this slice number is appended to the target name in Direct mode and
    /// passed on to the bulk loader.
    /// </summary>
    private readonly int slice;

    public Loader(
        IDatabase targetDb,
        QualifiedName tableName,
        LoaderColumnMappingSet mapping,
        LoadMode loadMode,
        TransferStatistics? statusIn = null,
        DirectTableWriterInfo? writerInfo = null,
        bool dryRun = false)
    {
        this.targetDb = targetDb;
        this.targetEngineType = targetDb.Engine.Type;
        this.tableName = tableName;
        this.mapping = mapping;
        this.dryRun = dryRun;
        this.targetColumns = this.mapping.GetTargetColumns();
        this.Mode = loadMode;
        this._status = statusIn ?? new ();
        this._status.IsSlowMode = this.Mode is not
            (LoadMode.Copy
            or LoadMode.Direct
            or LoadMode.DirectHierarchical
            or LoadMode.TruncInsertCopy);
        this.slice = this._status.Slice;
        this.writerInfo = writerInfo;
        this.targetColumnTypes = mapping.GetTargetTypes();
        this.targetNotNulls = mapping.GetTargetColumns().Select((c) => c.NotNull).ToArray();
        this.row = new LoaderRow(this.targetDb, this.targetColumns);
        this.SetEngineLimitations();
        this.reportTimer = MetadataLoader.CreateProgressTimer(_ => ReportProgress());
    }

    public Action<TransferStatistics>? ProgressCallback { private get; set; }

    /// <summary>
    /// The largest number of rows batched into one statement. Engine limits set it in the
    /// constructor, and SetUp can later override it to 1.
    /// </summary>
    private int recordsPerChunk = 1000;
    /// <summary>
    /// The character budget for one statement. SetUp subtracts the footer length from it, because
    /// the footer is appended only at flush.
    /// </summary>
    private int maxBlockSize = 1024 * 1024;
    /// <summary>
    /// Counts rows in the current statement, or in the current file in Direct mode. When it is 0,
    /// ProcessRowStatement writes the header instead of the delimiter.
    /// </summary>
    private int rowsInChunk;
    /// <summary>
    /// Suffix counter for split output files. SetUp starts it at 1 when a file row limit exists, so
    /// the first split file gets suffix _2.
    /// </summary>
    private int fileSplitIndex;
    private TransformingReader? reader;
    /// <summary>
    /// Incremented per row in ProcessRow and per executed statement in StatementFlush. Once it
    /// passes 10000, the transaction is committed and reopened.
    /// </summary>
    private int batchRecordsProcessed;

    private IBulkLoader? _bulkLoader;

    private String? insertSqlHeader;

    private string? insertSqlFooter;

    private string? rowPrefix;
    private string? rowSufix;
    private string? rowDelimiter;

    private IDirectDataWriter? directDataWriter;
    private IDirectDataWriterHierarchical? directDataWriterHierarchical;

    public Action<string>? LogSql { get; set; }
    public Action<string>? LogSqlError { get; set; }

    /// <summary>
    /// Only ever raises the processed count. Late or out-of-order bulk copy notifications therefore
    /// cannot move progress backwards.
    /// </summary>
    private void BulkCopyCallback(long recordsProcessed)
    {
        lock (progressLock)
        {
            if (recordsProcessed > _status.RecordsProcessed)
            {
                _status.RecordsProcessed = recordsProcessed;
            }
        }
    }

    /// <summary>
    /// Refreshes elapsed time, bytes read and the bulk loader's copied count before handing the
    /// shared statistics to the callback.
    /// </summary>
    private void ReportProgress()
    {
        _status.TimeTotalMs = watch.ElapsedMilliseconds;

        if (reader is not null)
        {
            _status.BytesProcessed = reader.BytesRead;
        }

        if (_bulkLoader is not null)
        {
            BulkCopyCallback(_bulkLoader.RecordsCopied ?? 0);
        }

        ProgressCallback?.Invoke(_status);
    }

    public Action<Exception>? ReportError { private get; set; }

    /// <summary>
    /// Only disposes the report timer and the writers. Finishing the writers happens earlier, in CleanupDirect during Execute.
    /// </summary>
    public async ValueTask DisposeAsync()
    {
        await reportTimer.DisposeAsync();

        if (directDataWriter is not null)
        {
            await directDataWriter.DisposeAsync();
        }

        if (directDataWriterHierarchical is not null)
        {
            await directDataWriterHierarchical.DisposeAsync();
        }

        GC.SuppressFinalize(this);
    }

    public int TimeoutCommmand { get; set; }

    public LoadMode Mode { get; }

    /// <summary>
    /// True for the modes whose LogSql output is executable statement text with inline values. Copy
    /// logs only a marker, and DifferentialCopy logs a template with bindings.
    /// </summary>
    public static bool LogsCompleteStatements(LoadMode mode)
    {
        return mode is LoadMode.Sequential or 
            LoadMode.Query or 
            LoadMode.InsertCopy or 
            LoadMode.InsertMultizoneCopy or 
            LoadMode.Script or 
            LoadMode.DifferentialQuery;
    }

    public String? SqlToRunBeforeLoad { get; set; }
    public String? SqlToRunAfterLoad { get; set; }

    public CancellationToken Cancellation { get; set; }

    /// <summary>
    /// Builds the statement pieces and writers that ProcessRowStatement, StatementFlush and
    /// ProcessRowDirect use. It runs in Execute after the constructor has applied engine limits, so
    /// the value set here wins for the listed modes.
    /// </summary>
    private void SetUp()
    {
        switch (Mode)
        {
            case LoadMode.Sequential or LoadMode.InsertCopy or LoadMode.DifferentialCopy:
                recordsPerChunk = 1;
                break;
        }

        var targetColumnNames =
            string.Join(",", this.targetColumns.Select((c) => this.targetDb.Expanded(c.Name)));

        insertSqlHeader = $"INSERT INTO {this.targetDb.Expanded(this.tableName)} ({targetColumnNames}) ";

        // Adds the overriding clause only when some target column is incrementing, so that the
        // source values are inserted instead of generated ones.
        if (this.targetDb.SupportsOverridingSystemValue)
        {
            if (this.targetColumns.Any((a) => a.Incrementing))
            {
                insertSqlHeader += "OVERRIDING SYSTEM VALUE ";
            }
        }

        insertSqlHeader += Mode is LoadMode.Sequential or LoadMode.Query or LoadMode.DifferentialCopy ? "SELECT " : "VALUES ";

        switch (Mode)
        {
            // These modes use the SELECT form of the header, with UNION ALL joining rows and no
            // per-row wrapping.
            case LoadMode.Sequential:
            case LoadMode.Query:
            case LoadMode.DifferentialCopy:
                rowDelimiter = " UNION ALL";
                rowPrefix = "";
                rowSufix = "";
                break;
            case LoadMode.InsertCopy:
            case LoadMode.InsertMultizoneCopy:
                rowDelimiter = ",";
                // Each row's values in parentheses, rows joined by commas.
                rowPrefix = "(";
                rowSufix = this.targetEngineType.IsOracleEngine() ? "/* keep yaml happy---#####_AUTO_#####_COL_LEN_MARKER_###---#### */)" : ")";
                break;
            // Script mode turns every row into its own complete statement. The INSERT header moves
            // into the row prefix and the chunk header becomes empty.
            case LoadMode.Script:
                rowDelimiter = ";";
                rowPrefix = $"{insertSqlHeader}(";
                rowSufix = $"$){this.targetDb.Engine.StatementDelimiter}";
                insertSqlFooter = ")";
                insertSqlHeader = "";
                break;
            // Builds a CASE expression instead of an insert, with one WHEN per row and the ELSE
            // footer closing it at flush.
            case LoadMode.DifferentialQuery:
                insertSqlHeader = "CASE ";

                rowPrefix = $"WHEN {this.targetDb.Expanded(this.tableName)} ({targetColumnNames}).id = $";
                rowSufix = "";
                rowDelimiter = " ";
                insertSqlFooter = "ELSE id END";
                break;
            case LoadMode.Direct:
                var lastName = slice > 1
                    ? tableName.NameAppend($"_{slice}")
                    : tableName;

                // Counts the first output file when rows will be split. A later split then
                // produces names ending in _2, _3 and so on.
                if (this.writerInfo?.FileRowLimit is not null)
                {
                    this.fileSplitIndex++;
                }

                directDataWriter = this.targetDb.GetDirectTableWriter(this.targetDb.Info, lastName, this.targetColumns,
                    this.writerInfo, null);
                break;
            case LoadMode.DirectHierarchical:
                directDataWriterHierarchical = this.targetDb.GetDirectTableWriter(this.targetDb.Info, tableName, this.targetColumns, this.writerInfo, null) as IDirectDataWriterHierarchical;
                break;
            case LoadMode.Copy:
            case LoadMode.Poke:
                break;

            default:
                throw new SwitchExpressionException(Mode);
        }

        // When session SQL applies only to the batch it is sent with, the before-load SQL is
        // prefixed to every statement instead of being run once in Execute.
        if (this.targetDb.LoadSessionSqlIsBatchScoped && this.SqlToRunBeforeLoad.HasContent())
        {
            insertSqlHeader =this.SqlToRunBeforeLoad + ";" + insertSqlHeader;
        }

        maxBlockSize -= insertSqlFooter?.Length ?? 0;

        // DifferentialCopy sends the same parameterized template every time, so it is logged once
        // here with semicolons removed, and StatementFlush skips logging it.
        if (Mode is LoadMode.DifferentialCopy)
        {
            LogSql?.Invoke($"{insertSqlHeader}{rowPrefix}{row.CommaSeparatedBindings}{rowSufix}{insertSqlFooter}".ReplaceSimple(";", null));
        }
    }

    /// <summary>
    /// Any failure inside the load becomes a failed Result that carries the pending statement text.
    /// Cancellation leaves the result successful. An exception thrown while handling a failure is
    /// held until every cleanup step below has run, and is then rethrown with its original stack.
    /// </summary>
    public async Task<Result> Execute(TransformingReader rdr)
    {
        var result = Result.Successful;

        this.reader = rdr;
        Exception? exception = null;
        try
        {
            try
            {
                this.SetUp();
                this.NewDbConnection();

                // When session SQL is not batch scoped, it runs once here, after the transaction
                // has begun.
                if (!this.targetDb.LoadSessionSqlIsBatchScoped)
                {
                    await this.WriteSqlToTarget(this.SqlToRunBeforeLoad);

                }

                switch (this.Mode)
                {
                    case LoadMode.Copy:
                        this._bulkLoader = this.CreateBulkLoader();

                        await this._bulkLoader.WriteToServer(this.reader, this.Cancellation);
                        break;
                    case LoadMode.DirectHierarchical:
                        while (this.reader.ReadHierarchy())
                        {
                            if (this.Cancellation.IsCancellationRequested)
                            {
                                break;
                            }

                            this.ProcessRowDirectHierarchical();
                        }
                        break;
                    default:
                        while (this.reader.Read())
                        {
                            if (this.Cancellation.IsCancellationRequested)
                            {
                                break;
                            }

                            await this.ProcessRow();
                        }

                        // Sends the last partly filled chunk. Without this, rows after the final
                        // full chunk would never be executed.
                        this.StatementFlush();
                        break;
                }
            }
            catch (TaskCanceledException)
            {
            }
            catch (Exception ex)
            {
                // The connection is repaired so the after-load SQL and the commit below can still
                // run on it.
                result = Result.Failure(ex, this.statement.ToString());
                this.targetDb.FixConnection(ex);
            }
        }
        catch (Exception e)
        {
            var p = e;
            exception = p;
        }

        // This and every step down to the final report run whether the load succeeded, failed or
        // was cancelled.
        await this.WriteSqlToTarget(this.SqlToRunAfterLoad);

        CleanupBulk(result);

        await this.targetDb.ProcessTableLoadFinished(this.tableName, this.targetColumns, this._status.RecordsProcessed);

        await CleanupDirect();

        this.targetDb.TransactionCommit();

        await reportTimer.DisposeAsync();
        // The total is set only after the bulk cleanup has settled the processed count.
        _status.RecordsTotal = _status.RecordsProcessed;

        _status.Result = result;
        ReportProgress();

        if (exception != null)
        {
            ExceptionDispatchInfo.Capture(exception).Throw();
        }
        
        return result;
    }

    /// <summary>
    /// In a dry run, no connection check or transaction takes place. A transaction is opened only
    /// for the statement-based modes, and only on engines that support transactions.
    /// </summary>
    void NewDbConnection()
    {
        if (dryRun)
        {
            return;
        }
        
        // Only a connection object that exists but is not open gets repaired. A null native
        // connection is skipped.
        if (targetDb.NativeConnection is { State: not ConnectionState.Open })
        {
            Helper.DebugLog($"Invalid connection state: {targetDb.NativeConnection.State}");
            this.targetDb.FixConnection();
        }

        if (this.Mode is not
            (LoadMode.Copy 
            or LoadMode.Direct 
            or LoadMode.DirectHierarchical) && !this.targetDb.Engine.IsNonTransactionableEngine())
        {
            this.targetDb.TransactionBegin(null);
        }
    }

    [MethodImpl(MethodImplOptions.AggressiveInlining)]
    private async ValueTask ProcessRow()
    {
        this.row.Fill(this.reader);

        switch (this.Mode)
        {
            // Poke fills and counts rows but writes nothing to the target.
            case LoadMode.Poke:          break;

            case LoadMode.Sequential:
            case LoadMode.Query:
            case LoadMode.InsertCopy:
            case LoadMode.InsertMultizoneCopy:
            case LoadMode.Script:
            case LoadMode.DifferentialCopy:
            case LoadMode.DifferentialQuery:
                this.ProcessRowStatement();
                break;          

            case LoadMode.Direct:
                await this.ProcessRowDirect();
                break;

            default:
                throw new SwitchExpressionException(this.Mode);
            
        }
        
        // Every mode except a thrown default counts the row here. For statement modes, this
        // happens after the row's SQL may already have been flushed.
        this.batchRecordsProcessed++;
        this._status.RecordsProcessed++;
    }

    /// <summary>
    /// The bulk loader reports progress through BulkCopyCallback. With blob extraction it notifies
    /// every 10 rows instead of every 10000, because each row can be large.
    /// </summary>
    private IBulkLoader CreateBulkLoader()
    {
        this.LogSql?.Invoke("BULK COPY");

        IBulkLoader _bulkLoader;
        var NotifyAfter = this.reader.ExtractBlob is not null ? 10 : 10000;
        _bulkLoader = this.targetDb.NewBulkLoader(new BulkLoaderSettings
        {
            TableName = this.tableName,
            SourceColumns = this.mapping.GetSourceColumns(),
            TargetColumns = this.mapping.GetTargetColumns(),
            Slice = slice,
            Callback = this.BulkCopyCallback,
            NotifyAfter = NotifyAfter,
        });
        return _bulkLoader;
    }

    /// <summary>
    /// Takes the larger of the counts read before and after Close, because Close can finish copying
    /// outstanding rows. BulkCopyCallback then keeps the larger of that value and the count already
    /// stored.
    /// </summary>
    private void CleanupBulk(Result result)
    {
        if (this._bulkLoader is not null)
        {
            long recordsProcessed = result.IsSuccess ? this._status.RecordsTotal : 0;
            long _recordsProcessed = this._bulkLoader.RecordsCopied ?? recordsProcessed;
            recordsProcessed = Math.Max(_recordsProcessed, this._bulkLoader.RecordsCopied ?? 0);

            this._bulkLoader.Close();

            recordsProcessed = Math.Max(recordsProcessed, this._bulkLoader.RecordsCopied ?? 0);
            this.BulkCopyCallback(recordsProcessed);
        }
    }

    /// <summary>
    /// Appends one row to the chunk: the header for the first row, otherwise the delimiter,
    /// followed by the prefix, the values and the suffix. DifferentialCopy appends binding
    /// placeholders, because its values travel as parameters of a single-row statement.
    /// </summary>
    private void ProcessRowStatement()
    {
        var oldSize = this.statement.Length;

        this.statement.Append(this.rowsInChunk == 0
            ? this.insertSqlHeader
            : this.rowDelimiter);

        this.statement.Append(this.rowPrefix);

        if (this.Mode == LoadMode.DifferentialCopy)
        {
            this.statement.Append(this.row.CommaSeparatedBindings);
        }
        else
        {
            this.statement.Append(this.row.GetCommaSeparatedValues());
        }

        this.statement.Append(this.rowSufix);

        this.rowsInChunk++;

        // When a later row pushes the statement past maxBlockSize, that row is cut off, the
        // earlier rows are flushed, and the row is added again as the first row of a new
        // statement. A single oversized row is still sent, because the check needs more than one
        // row, and this also stops the recursion.
        if (this.rowsInChunk > 1 && this.statement.Length > this.maxBlockSize)
        {
            this.statement.Length = oldSize;
            this.StatementFlush();
            this.ProcessRowStatement();
        }

        // For example, on Maria with InsertMultizoneCopy, the 100th row triggers the flush and the
        // 101st row starts with the header again.
        if (this.rowsInChunk >= this.recordsPerChunk)
        {
            this.StatementFlush();
        }
    }

    /// <summary>
    /// Executes the built statement and then always clears it and resets the row count. A failure
    /// is reported and the connection repaired, but the exception is not rethrown, so loading
    /// continues with the next chunk.
    /// </summary>
    private void StatementFlush()
    {
        if (this.statement.Length == 0)
        {
            return;
        }

        this.statement.Append(this.insertSqlFooter);

        var sql = this.statement.ToString();

        try
        {
            if (this.Mode != LoadMode.DifferentialCopy)
            {
                this.LogSql?.Invoke(sql);
            }

            if (!dryRun)
            {
                // The parameters come from the current row's values. This matches the statement
                // because these modes flush after each row.
                if (this.Mode == LoadMode.DifferentialCopy)
                {
                    this.targetDb.ExecuteSql(sql,
                        this.targetDb.GetSanitizedParameterVar(this.row.Values, this.targetColumnTypes,
                            this.targetNotNulls), this.TimeoutCommmand);
                }
                else
                {
                    this.targetDb.ExecuteSql(sql, this.TimeoutCommmand);
                }

                // Commits periodically so a long load does not keep one ever-growing transaction.
                // Each new transaction starts right away for the following statements.
                if (this.targetDb.TransactionExists && ++this.batchRecordsProcessed > 10000)
                {
                    this.batchRecordsProcessed = 0;
                    this.targetDb.TransactionCommit();
                    this.targetDb.TransactionBegin(null);
                }
            }
        }
        catch (Exception e)
        {
            this.ReportError?.Invoke(e);
            this.targetDb.FixConnection(e, sql);
        }
        finally
        {
            this.statement.Clear();
            this.rowsInChunk = 0;
        }
    }

    /// <summary>
    /// Rolls over to a new output file once the row limit is reached. The old writer is finished
    /// before it is replaced, and the name suffix comes from fileSplitIndex.
    /// </summary>
    private async ValueTask ProcessRowDirect()
    {
        if (this.writerInfo?.FileRowLimit is not null
            && this.rowsInChunk >= this.writerInfo.FileRowLimit)
        {
            this.fileSplitIndex++;
            this.rowsInChunk = 0;
            var baseName = slice > 1
                ? this.tableName.NameAppend($"_{slice}")
                : this.tableName;
            var lastName = baseName.NameAppend($"_{this.fileSplitIndex}");

            await directDataWriter.Finish();
            await directDataWriter.DisposeAsync();
            directDataWriter = this.targetDb.GetDirectTableWriter(this.targetDb.Info, lastName, this.targetColumns,
                this.writerInfo, null);
        }

        this.rowsInChunk++;
        await this.directDataWriter.WriteRow(this.row.Values, 0);
    }

    /// <summary>
    /// Forwards every hierarchy token to the writer but counts one record only per element start.
    /// </summary>
    private void ProcessRowDirectHierarchical()
    {
        this.directDataWriterHierarchical.WriteHierarchy(this.reader.CurrentHierarchy.state, this.reader.CurrentHierarchy.hierarchyName, this.reader.CurrentHierarchy.value, this.reader.CurrentHierarchy.isArray);

        if (this.reader.CurrentHierarchy.state == HierarchyToken.BeginElement)
        {
            this._status.RecordsProcessed++;
        }
    }

    /// <summary>
    /// Finishing flushes and completes the writers' output, and happens before the transaction
    /// commit in Execute.
    /// </summary>
    private async Task CleanupDirect()
    {
        if (this.directDataWriter is not null)
        {
            await this.directDataWriter.Finish();
        }

        if (this.directDataWriterHierarchical is not null)
        {
            await this.directDataWriterHierarchical.Finish();
        }
    }

    /// <summary>
    /// Empty or null SQL is skipped. A dry run logs the SQL without executing it.
    /// </summary>
    async ValueTask WriteSqlToTarget(string? sql)
    {
        if (sql.HasContent())
        {
            this.LogSql?.Invoke(sql);

            if (!dryRun)
            {
                await this.targetDb.ExecuteSqlAsync(sql, this.TimeoutCommmand);
            }
        }
    }

    /// <summary>
    /// Runs in the constructor, before SetUp. The per-engine switch is applied first, and the
    /// engine-family checks after it can overwrite those values.
    /// </summary>
    private void SetEngineLimitations()
    {
        switch (this.targetEngineType)
        {
            case EngineType.MariaDB:
                this.recordsPerChunk = 100;
                break;
            case EngineType.Access:
                this.maxBlockSize = 32 * 1024;
                // Access allows 30 rows per statement only in a 64-bit process, and otherwise one
                // row.
                this.recordsPerChunk = Environment.Is64BitProcess ? 30 : 1;
                break;
            case EngineType.Firebird:
            case EngineType.Snowflake:
            case EngineType.Cassandra:
            case EngineType.Infobright:
            case EngineType.ClickHouse:
                this.recordsPerChunk = 100;
                break;
            case EngineType.Oracle:
                if (Mode != LoadMode.Copy)
                {
                    this.recordsPerChunk = 100;
                }
                break;
        }

        if (this.targetEngineType.IsMySqlEngine())
        {
            // Uses half of the smaller of the server packet size and 4194304. A 16 MB packet size
            // gives a budget of 2097152 characters.
            this.maxBlockSize = (int)(Math.Min(this.targetDb.MaxPacketSize, 4194304) * 0.5);
        }
        else if (this.targetEngineType.IsPostgresEngine())
        {
            this.recordsPerChunk = 10000;
        }
        else if (this.targetEngineType.IsOracleEngine())
        {
            // These Oracle values override the general Oracle setting of 100. SetUp later resets
            // DifferentialCopy to 1 row per chunk.
            switch (Mode)
            {
                case LoadMode.DifferentialCopy:
                    this.recordsPerChunk = 10000;
                    break;
                case LoadMode.DifferentialQuery:
                    this.recordsPerChunk = 50;
                    this.maxBlockSize = 64 * 1024;
                    break;
            }
        }
    }
}
