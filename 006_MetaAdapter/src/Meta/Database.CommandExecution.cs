/*
 * Wraps ADO.NET command execution for an abstract database connection. The Safe methods call the
 * throwing methods and turn any exception into a ResultTuple or Result failure instead of
 * propagating it. The throwing methods first call FixConnection and then rethrow. DryRun
 * short-circuits execution after the command has been prepared. The nested ordinal classes hold
 * column positions that the reader callbacks resolve once and then reuse for every row.
 */
using FluentValidation;
using Meta.Interfaces;
using Meta.Model;
using Meta.Partitioning.Descriptors;
using Meta.Readers;
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Data.Common;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Linq.Expressions;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using Util;
using Util.Extensions;

namespace Meta
{
    public abstract partial class Database : IDatabase, IConnValidation, IAsyncDisposable, ISqlGenerator
    {
        #region Interface members

        #region Methods

        #region Data Management

        public async Task<ResultTuple> ConnectSafeAsync()
        {
            try
            {
                return await ConnectAsync();
            }
            catch (Exception exception)
            {
                // Any exception from ConnectAsync, including one thrown before it awaits, is
                // returned as a failure value, so callers only need to check the result.
                return ResultTuple.Failure($"Error connecting to {Engine}. {Description}", exception, StringResolver.GetString(1332328472));
            }
        }

        public async Task<ResultTuple> ExecuteSqlAsync(string sql, int commandTimeout = 30)
        {
            try
            {
                // The overload runs with no parameters, and success is reported only when it
                // completes without throwing.
                await ExecuteSqlAsync(sql, null, commandTimeout);
                return ResultTuple.Success;
            }
            catch (Exception exception)
            {
                return ResultTuple.Failure(exception, $"Error '{sql}' in database {Name}");
            }
        }

        public async Task<Result<IDataReader>> GetReaderSafeAsync(string sql, int commandTimeout = 30, CommandParameter[] commandParameters = null, CancellationToken cancellationToken = default)
        {
            try
            {
                // The failure from GetReaderAsync reaches this point only after FixConnection has
                // already run inside that method.
                IDataReader dataReader = await GetReaderAsync(sql, commandTimeout, commandParameters, cancellationToken);
                return Result<IDataReader>.Success(dataReader);
            }
            catch (Exception exception)
            {
                return Result<IDataReader>.Failure(exception, $"Error '{sql}' in database {Name}");
            }
        }

        public async Task<long> FirstElementAsync(QualifiedName qualifiedName, string wherePredicates, int commandTimeout = 30)
        {
            var whereClause = wherePredicates.HasContent() ? $" WHERE {wherePredicates}" : null;
            // MIN(1) yields 1 when at least one row matches and NULL when none match, so this
            // tests whether a row exists rather than counting rows.
            var result = await ExecuteScalarAsync($"SELECT MIN(1) FROM {Expanded(qualifiedName)}{whereClause}", commandTimeout);
            // A null scalar becomes 0, so an empty or fully filtered table returns 0 and any match
            // returns 1.
            return result.ToNullableLong().GetValueOrDefault();
        }
        #endregion

        #region AsyncDisposable

        /// <see cref="System.IAsyncDisposable.DisposeAsync()"/>.
        public async ValueTask DisposeAsync()
        {
            await DisposeAsync(true);
            // Suppressing finalization keeps a finalizer from repeating the cleanup that
            // DisposeAsync(true) has just done.
            GC.SuppressFinalize(this);
        }
        #endregion

        #endregion

        #endregion

        #region Table Data Access

        #region Data Access

        #region Parameters
        public async Task<IDataReader> GetReaderAsync(string sql, int commandTimeout = 30, CommandParameter[]? commandParameters = null, CancellationToken cancellationToken = default)
        {
            try
            {
                // The command is prepared before the DryRun check, so a dry run still goes through
                // parameter setup and can still throw from it.
                var command = PrepareCommand(sql, commandTimeout, commandParameters);

                // In a dry run the caller gets an empty reader, and nothing is sent to the server.
                if (DryRun) return EmptyReader.Instance;

                return await command.ExecuteReaderAsync(cancellationToken);
            }
            catch (Exception exception)
            {
                // The connection is repaired before rethrowing, so the next call can succeed,
                // while this caller still sees the original exception.
                FixConnection(exception, sql);
                throw;
            }
        }

        public async Task<IDataReader> GetReaderAsync(string sql, CommandParameter[] commandParameters)
        {
            return await GetReaderAsync(sql, 30, commandParameters);
        }
        #endregion

        /// <see cref="IDatabase.ProcessRecordsSafeAsync"/>.
        public async Task<bool> ProcessRecordsSafeAsync(string sql, Action<IDataRecord> recordAction, Action<IDataReader>? schemaTableAction = null, CancellationToken cancellationToken = default)
        {
            // A timeout of 0 means no command timeout in ADO.NET, which lets long reads run to
            // completion.
            var readerResult = await GetReaderSafeAsync(sql, 0, [], cancellationToken);

            var dataReader = readerResult.Value;
            return ReadRecords(recordAction, schemaTableAction, dataReader, cancellationToken);
        }

        protected async Task<(QualifiedName, string, string[])[]> GetDistributionPoliciesAsync(string sql)
        {
            // ReadRecord indexes the record with these ordinals, so they must be resolved from the
            // reader's schema before the first row is read.
            var ordinalCache = new OrdinalCache
            {
                FirstOrdinal = -1,
                SchemaOrdinal = -1,
                CommentOrdinal = -1,
                FourthOrdinal = -1,
                FifthOrdinal = -1,
                Entries = new List<(QualifiedName, string, List<string>)>()
            };

            if (!await ProcessRecordsSafeAsync(sql, ordinalCache.ReadRecord, ordinalCache.ResolveOrdinals))
            {
                throw new InvalidOperationException($"Error reading distribution policies in database {Name}");
            }

            // Each entry's mutable column list is frozen into an array once all rows have been
            // grouped.
            return ordinalCache.Entries.Select(entry => (entry.Item1, entry.Item2, entry.Item3.ToArray())).ToArray();
        }

        #endregion

        #region Data Definition and Data Manipulation
        public async Task<int> ChangeAsync(string sql, int commandTimeout = 30, CommandParameter[]? commandParameters = null)
        {
            try
            {
                using var command = PrepareCommand(sql, commandTimeout, commandParameters);

                if (DryRun) return -1;

                return await command.ExecuteNonQueryAsync();
            }
            catch (Exception exception)
            {
                FixConnection(exception, sql);
                throw;
            }
        }
        #endregion

        #endregion

        #region Nested types

        private sealed partial class OrdinalCache
        {
            internal void ReadRecord(IDataRecord record)
            {
                var firstPart = record[FirstOrdinal].ToNullableString()?.Trim();
                var secondPart = record[SchemaOrdinal].ToString().Trim();
                var qualifiedName = new QualifiedName(firstPart, secondPart);
                var comment = record[CommentOrdinal].ToNullableString();
                var position = record[FourthOrdinal].ToNullableInteger();
                var column = record[FifthOrdinal].ToNullableString()?.Trim();

                // A row whose position is greater than 1 continues the previous policy. For
                // example, rows with position 1 and column x, then position 2 and column y, give
                // one entry with columns [x, y].
                if (position > 1)
                {
                    if (column != null)
                    {
                        // Last() throws if no entry exists yet, so the first row must have
                        // position 1 or null.
                        Entries.Last().Item3.Add(column);
                    }
                    return;
                }

                // A null position compares as not greater than 1, so such a row always starts a
                // new entry, with an empty column list when its column is null.
                List<string> columns = column == null ? new List<string>() : [column];
                Entries.Add((qualifiedName, comment, columns));
            }
        }

        private sealed partial class TableSizeOrdinals
        {
            public int NameOrdinal;
            public int SchemaOrdinal;
            public int RowsOrdinal;
            public int BytesOrdinal;
            public int PartitionOrdinal;
            public bool HasPartition;
            public List<TableSizeInformation> Sizes;

            internal void ReadOrdinals(IDataReader reader)
            {
                NameOrdinal = reader.GetOrdinal(StringResolver.GetString(1332328389));
                SchemaOrdinal = reader.GetOrdinal(StringResolver.GetString(1332328400));
                RowsOrdinal = reader.GetOrdinal(StringResolver.GetString(1332328338));
                BytesOrdinal = reader.GetOrdinal(StringResolver.GetString(1332328381));
                // HasPartition must be set before this call. When it is false, PartitionOrdinal
                // stays -1 and must not be used to index a record.
                PartitionOrdinal = HasPartition ? reader.GetOrdinal(StringResolver.GetString(1332327502)) : -1;
            }
        }

        #endregion
    }
}
