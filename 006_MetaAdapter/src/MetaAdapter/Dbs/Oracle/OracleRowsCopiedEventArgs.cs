/*
 * Carries the running row count passed to the bulk-copy progress callback.
 */
namespace MetaAdapter.Dbs.Oracle;

public class OracleRowsCopiedEventArgs(long rows)
{
    public long RowsCopied { get; } = rows;
}
