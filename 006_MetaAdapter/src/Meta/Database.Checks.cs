/*
 * Exports object reports, tests connections, checks that key columns are unique and non-null, and
 * loads table metadata for a database object. A connection attempt runs Connect on a worker thread
 * only when not already connected, and the connection test always disconnects afterward. The
 * uniqueness check sends relational engines to VerifyColumnsAsync; other engines stream the key
 * columns through a table reader and keep a hash of each row's key values in a set. FetchAllAsync
 * loads columns for every table, then indexes, then constraints, and GetForeignTables reads the
 * constraints loaded this way.
 */
using System.Security.Cryptography;
using System.Text;
using FluentValidation;
using FluentValidation.Results;
using Meta.Interfaces;
using Meta.Model;
using System.Threading;

namespace Meta
{
    /// <summary>
    /// Base class for database objects.
    /// </summary>
    public abstract partial class Database : IDatabase, IConnValidation, IAsyncDisposable, ISqlGenerator
    {
        /// <summary>
        /// Saves the content of the specified database objects to files.
        /// </summary>
        /// <param name="path">The destination directory path.</param>
        /// <param name="directory">The sub directory for all objects.</param>
        /// <param name="tables">The objects to save.</param>
        /// <returns>The <see cref="Task">Task</see>.</returns>
        internal static async Task WriteReportsAsync(string path, string directory, IEnumerable<IDatabaseObject> tables)
        {
            // With no objects, no directory is created and nothing is written.
            if (tables.Any())
            {
                path = Path.Combine(path, directory);
                Directory.CreateDirectory(path);
                foreach (var table in tables)
                {
                    // Each object gets its own file named after it with a .sql extension, so two
                    // objects with the same name leave only the last report.
                    await File.WriteAllTextAsync(Path.Combine(path, table.Name.AsString + ".sql"), table.ToReport());
                }
            }
        }

        /// <inheritdoc/>
        public async Task<Util.Result> TestConnectionAsync()
        {
            var sb = new StringBuilder();
            var connected = await TryConnectAsync();
            var result = connected.Ok ? Util.Result.Successful : Util.Result.Failure(connected.Message);
            IConnValidation.AppendValidation(sb, result);
            // Disconnect is called whether or not the attempt succeeded.
            Disconnect();
            return IConnValidation.AsResult(sb);
        }

#if REPEAT_OF_DATABASE_CS // repeat of Database.TryConnectAsync in Database.cs, the fuller copy, which is built
        /// <inheritdoc/>
        public async Task<Util.ResultTuple> TryConnectAsync()
        {
            if (!Connected)
            {
                await Task.Run(Connect);
            }
            // The outcome depends only on Connected after the attempt; exceptions thrown by
            // Connect are not caught here.
            return Connected ? Util.ResultTuple.Success : Util.ResultTuple.Failure($"Unable to connect to {Engine} database {Description}.");
        }

#endif
        /// <inheritdoc/>
        public async Task<Util.ResultTuple> EnsureUniqueTableRowsAsync(QualifiedName tableName, TableColumn[] primaryKeyColumns)
        {
            // A null or empty column array fails before any query runs, which is what makes the
            // null-forgiving access below hold.
            if ((primaryKeyColumns?.Length ?? 0) <= 0)
            {
                return Util.ResultTuple.Failure($"No usable unique columns found for {tableName}.", nameof(EnsureUniqueTableRowsAsync));
            }
            var colNames = primaryKeyColumns!.Select(a => a.Name).ToArray();
            if (IsRelational)
            {
                return await Task.Run(() => VerifyColumnsAsync(tableName, primaryKeyColumns, colNames));
            }
            // The reader is disposed when this method returns, after the uniqueness check has
            // consumed it.
            using var reader = GetTableReader(tableName, colNames, colNames, string.Empty, GetCommandTimeout());
            return await CheckUniquenessFromReaderAsync(reader, tableName, primaryKeyColumns);
        }

        /// <summary>Checks that the specified reader rows for unique values across the specified table columns.</summary>
        /// <param name="reader">The data reader for a table.</param>
        /// <param name="tableName">The table name (for logging).</param>
        /// <param name="primaryKeyColumns">The columns for uniqueness.</param>
        /// <returns>A <see cref="Util.ResultTuple"/> result.</returns>
        protected static async Task<Util.ResultTuple> CheckUniquenessFromReaderAsync(System.Data.IDataReader reader, QualifiedName tableName, TableColumn[] primaryKeyColumns)
        {
            if (!ArrayHelpers.HasElements(primaryKeyColumns))
            {
                return Util.ResultTuple.Failure($"No usable unique columns found for {tableName}.", nameof(EnsureUniqueTableRowsAsync));
            }

            // The reader is consumed on a thread-pool thread, and the check stops at the first
            // null or duplicate it finds.
            return await Task.Run(() =>
            {
                using var md5 = MD5.Create();
                var rows = new HashSet<string>();
                var vals = new List<object>();
                var colNames = string.Join(",", primaryKeyColumns.Select(a => a.Name));
                var colTypes = primaryKeyColumns.Select(a => a.DataType.ColumnType).ToArray();
                var msg = "";
                // Row numbers in messages are 1-based: the first row read is reported as row 1.
                var i = 0;
                while (reader.Read())
                {
                    i++;
                    vals.Clear();
                    foreach (var col in primaryKeyColumns!)
                    {
                        var val = reader[col.Name];
                        // A null or DBNull value in any key column fails the whole check at that
                        // row.
                        if(val == null || val is DBNull)
                        {
                            msg = $"Null value detected in column {col.Name} on row {i}";
                            return Util.ResultTuple.Failure(msg, nameof(EnsureUniqueTableRowsAsync));
                        }
                        vals.Add(val);
                    }
                    // Rows are compared by an MD5 hash of their typed key values, Base64-encoded
                    // with padding removed, so only hashes are kept in memory. For example, keys
                    // (1,"A") on rows 1 and 2 produce the same hash, and row 2 fails.
                    var hash = Convert.ToBase64String(md5.ComputeHash(Helper.ValuesAsByteArray(vals.ToArray(), colTypes))).TrimEnd('=');
                    var dupe = rows.Contains(hash);
                    var vs = string.Join(",", vals);
                    if (dupe)
                    {
                        // The full key values go only to the log; the returned message omits the
                        // values and the table name.
                        var m = $"Duplicate values detected in {tableName}/[{colNames}] on row {i}: [{vs}].";
                        Util.Log.Info(m);
                        msg = $"Duplicate values detected in [{string.Join(",", primaryKeyColumns.Select(a => a.Name))}] on row {i}";
                        return Util.ResultTuple.Failure(msg, nameof(EnsureUniqueTableRowsAsync));
                    }
                    rows.Add(hash);
                }
                // Reached only when every row had non-null, distinct keys, so an empty table also
                // succeeds.
                Util.Log.Info($"Validated unique table rows for {tableName}/[{colNames}].");
                return Util.ResultTuple.Success;
            });
        }

        /// <inheritdoc/>
        public async Task<bool> FetchAllAsync(Action<MetadataFetchError>? error, Table[] tables, CancellationToken stoppingToken, Action<MetadataFetchStatus>? status)
        {
            // step counts the tables handled in the current stage and is reset to zero for each
            // stage.
            var step = 0;
            var stage = MetadataFetchStage.Column;
            var success = true;
            foreach (var table in tables)
            {
                // Cancellation is checked before each table; returning false here skips the final
                // status of the stage.
                if (stoppingToken.IsCancellationRequested)
                {
                    return await Task.FromResult(false);
                }
                // With three tables, the statuses carry steps 0, 1 and 2, and the closing status
                // carries 3 with no table name.
                status?.Invoke(new(this, stage, table.Name, step++, tables.Length));
                table.ClearColumns();
                // The token only stops a task that has not yet started; FetchColumns itself never
                // receives it.
                await Task.Run(() => FetchSingleTableColumns(table, true), stoppingToken);
            }
            // A status with a null table name and a step equal to the table count marks the end of
            // a stage.
            status?.Invoke(new(this, stage, null, step, tables.Length));
            step = 0;
            stage = MetadataFetchStage.Index;
            foreach (var table in tables)
            {
                if (stoppingToken.IsCancellationRequested)
                {
                    return false;
                }

                status?.Invoke(new(this, stage, table.Name, step, tables.Length));
                table.ClearIndexes();
                await Task.Run(() => FetchSingleTableIndexes(table), stoppingToken);
                step++;
            }
            status?.Invoke(new(this, stage, null, step, tables.Length));
            step = 0;
            stage = MetadataFetchStage.Constraint;
            foreach (var table in tables)
            {
                if(stoppingToken.IsCancellationRequested)
                {
                    return false;
                }
                
                status?.Invoke(new(this, stage, table.Name, step, tables.Length));
                table.ClearConstraints();
                await Task.Run(() => FetchSingleTableConstraints(table), stoppingToken);
                step++;
            }
            status?.Invoke(new(this, stage, null, step, tables.Length));
            // success is never changed, so a run that is not cancelled always returns true.
            return await Task.FromResult(success);
        }

        /// <summary>Gets list of foreign key relations.</summary>
        /// <param name="tableName">The referenced table name.</param>
        /// <returns>The array of relations.</returns>
        public IEnumerable<Table> GetForeignTables(QualifiedName tableName)
        {
            // Returns tables that have at least one foreign key constraint whose ForeignTableName
            // equals tableName, using the constraints already loaded into each table.
            return Tables.Where(a => a.Constraints.Count(r => r.Type == ConstraintType.ForeignKey && r.ForeignTableName == tableName) > 0);
        }

        /// <summary>Sets up and executes the <see cref="ExecuteScalarAsync(Meta.Model.DbCommandText, int)">ExecuteScalarAsync</see> method.</summary>
        /// <param name="sql">The SQL statement.</param>
        /// <param name="commandTimeout">The command timeout.</param>
        /// <returns>A <see cref="Util.ResultTuple"/> result.</returns>
        private async Task<(Util.ResultTuple, object?)> ExecuteScalarWithResultAsync(string sql, int commandTimeout)
        {
            try
            {
                var res = await ExecuteScalarAsync(sql, commandTimeout);
                return (Util.ResultTuple.Success, res);
            }
            catch (Exception e)
            {
                // Any exception becomes a failure that carries its message and the exception
                // itself, paired with a null value.
                return (Util.ResultTuple.Failure(e.Message, e, nameof(ExecuteScalarAsync)), null);
            }
        }
    }
}
