/*
 * Stages rows for one target table in a pipe-delimited temporary file, then loads that file with a
 * single COPY. CreateWriter opens the file that FlushCsv later reads. FlushCsv closes it, runs
 * COPY in a transaction, adds the returned counts to the running totals, and deletes the file
 * whether COPY succeeds or fails.
 */
using System.Data;
using System.Data.Odbc;
using Meta;
using MetaAdapter.Dbs.Csv;
using MetaAdapter.Dbs.Csv.NativeCsv;
using MetaAdapter.Dbs.Vertica;
using MetaAdapter.Dbs.VerticaOdbc;
using Meta.Loader;

internal sealed class OdbcVerticaBulkCopy(VerticaOdbcDatabase db, QualifiedName tableName, LoaderColumnInfo[] columns, int part, int nextval) : BaseVerticaBulkCopy(db, tableName, columns, nextval)
{
    /// <summary>
    /// A nonzero part appends "-part" to the name, so part 2 gives a name ending in "-2-copy.csv"
    /// and the parts of one table never write to the same file.
    /// </summary>
    private readonly string csvPath = Path.Combine(tempFolder, Util.Helpers.FileHelper.SanitizeFilename($"{tableName}{(part != 0 ? "-" + part : null)}-copy.csv"));

    protected override CsvWriter CreateWriter(LoaderColumnInfo[] columns)
    {
        Directory.CreateDirectory(tempFolder);
        var opts = new CsvOptions
        {
            Delimiter = '|',
            RowDelimiter = "\n",
            Quoting = CsvQuoting.None,
            ColumnNamesInFirstRow = true,
        };
        return new CsvWriter(csvPath, columns, opts);
    }

    protected override async ValueTask FlushCsv(CsvWriter writer, LoaderColumnInfo[] columns)
    {
        // The writer is closed first so every row is flushed to disk before COPY reads the
        // file.
        await writer.DisposeAsync();

        var colList = string.Join(", ", columns.Select(ColFormat));
        // Single quotes in the path are doubled to keep the SQL literal intact. The header,
        // delimiter and record terminator here must stay in step with the options in CreateWriter.
        var raw = $"""
            COPY {db.Expanded(tableName)} ({colList})
            FROM LOCAL '{writer.FileName.Replace("'", "''")}' WITH (FORMAT csv, HEADER true, RECORD TERMINATOR '{"\n"}', DELIMITER '{"|"}', ENCODING 'UTF-8')
            ;
            """;

        var nc = (OdbcConnection)db.NativeConnection;
        db.TransactionBegin();
        try
        {
            using var cmd = new OdbcCommand(raw, nc, (OdbcTransaction?)db.Transaction);
            using var reader = cmd.ExecuteReader();
            while (reader.Read())
            {
                TotalAccepted += Convert.ToInt64(reader["vertica_accepted"]);
                TotalRejected += Convert.ToInt64(reader["vertica_rejected"]);
            }
            db.TransactionCommit();
        }
        catch
        {
            db.TransactionRollback();
            throw;
        }
        finally { Util.Helpers.FileHelper.TryDelete(writer.FileName); }
    }
}
