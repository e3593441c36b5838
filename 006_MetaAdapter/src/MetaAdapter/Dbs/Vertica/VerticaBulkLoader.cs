/*
 * Exposes VerticaBulkCopy through the IBulkLoader interface, turning its row-count events into the
 * settings callback and reporting TotalAccepted as the copied count.
 */
using System.Data;
using System.Threading;
using System.Threading.Tasks;
using Meta.Writer;

namespace MetaAdapter.Dbs.Vertica;

public sealed class VerticaBulkLoader : IBulkLoader
{
    private VerticaBulkCopy loader;

    public VerticaBulkLoader(VerticaDatabase db, BulkLoaderSettings settings)
    {
        loader = new VerticaBulkCopy(db, settings.TableName, settings.TargetColumns, settings.NotifyAfter);
        if (settings.Callback != null)
            loader.VerticaRowsCopied += a => settings.Callback(a.RowsCopied);
    }

    public void Dispose()
    {
        Close();
        loader = null;
    }

    public long? RecordsCopied => loader.TotalAccepted;

    public Task WriteToServer(IDataReader reader, CancellationToken cancellation) =>
            loader.WriteToServerAsync(reader, cancellation);

    public void Close()
    {
        loader.Close();
    }
}
