/*
 * What IDatabase.NewBulkLoader hands back and the loader drives: it streams the rows
 * of a reader into the target table named in BulkLoaderSettings.
 */
using System.Data;

namespace Meta.Writer;

public interface IBulkLoader : IDisposable
{
    /// <summary>Rows written so far; null where the provider doesn't count them.</summary>
    long? RecordsCopied { get; }

    Task WriteToServer(IDataReader reader, CancellationToken cancellation);

    void Close();
}
