/*
 * Sends each buffered chunk to the server with one COPY ... FROM STDIN statement through the
 * Vertica copy stream. Fields are separated by NUL and rows by RECORD_DELIMITER, with quoting off,
 * and the stream's reject count is added to TotalRejected.
 */
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using MetaAdapter.Dbs.Csv;
using MetaAdapter.Dbs.Csv.NativeCsv;
using Meta;
using Meta.Loader;
using Meta.Writer;
using Vertica.Data.VerticaClient;

namespace MetaAdapter.Dbs.Vertica;

internal class VerticaBulkCopy : BaseVerticaBulkCopy
{
    private const char VALUE_DELIMITER = '\0';

    public VerticaBulkCopy(VerticaDatabase db, QualifiedName tableName, LoaderColumnInfo[] columns, int notifyAfter)
            : base(db, tableName, columns, notifyAfter) { }

    protected override CsvWriter CreateWriter(LoaderColumnInfo[] columns)
    {
        var opts = new CsvOptions
        {
            Delimiter = VALUE_DELIMITER,
            RowDelimiter = RECORD_DELIMITER,
            Quoting = CsvQuoting.None,
            ColumnNamesInFirstRow = false,
        };
        // Capacity is 1.3 times CHUNK_SIZE, which is 5452595 after truncation, leaving room for
        // the row that pushes a chunk past the threshold.
        return new CsvWriter((int)(CHUNK_SIZE * 1.3), columns, opts);
    }

    protected override ValueTask FlushCsv(CsvWriter writer, LoaderColumnInfo[] columns)
    {
        var colList = string.Join(", ", columns.Select(ColFormat));
        var flags = $"[RECORD_TERMINATOR='{RECORD_DELIMITER}';DELIMITER='{VALUE_DELIMITER}';ENFORCELENGTH;EXCEPTIONSEVERITY=2;REJECTMAX=2100000000]";
        var sql = $@"COPY {db.Expanded(tableName)} ({colList})
FROM STDIN WITH PARSER cstore_parser {flags}";

        var vs = new VerticaCopyStream((VerticaConnection)db.NativeConnection, sql);
        vs.Start();

        using var ms = new MemoryStream();
        using var wrtr = new StreamWriter(ms);
        try
        {
            wrtr.Write(writer.GetStringBuilder());
            wrtr.Flush();
            // Rewinds the stream so the copy reads the chunk from its start.
            ms.Position = 0;
            vs.AddStream(ms, true);

            // The copy runs synchronously, so the returned ValueTask is already complete.
            vs.Execute();
            TotalRejected += vs.Rejects.Count;
        }
        finally
        {
            vs.Finish();
        }
        return ValueTask.CompletedTask;
    }
}
