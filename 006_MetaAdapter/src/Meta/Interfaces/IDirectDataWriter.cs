/*
 * A writer of one table's rows straight into a file (CSV, SIARD, DBF, ...), as
 * IDatabase.GetDirectTableWriter hands it back. Finish completes the table; DisposeAsync releases it.
 */
namespace Meta.Interfaces;

public interface IDirectDataWriter : IAsyncDisposable
{
    ValueTask WriteRow(object?[] values, long bytesRead);

    ValueTask Finish();
}

/// <summary>The SQL text forms that Database offers through IDatabase.SqlGenerator.</summary>
public interface ISqlGenerator
{
    string FormatTriggerActivation(Meta.Model.TriggerActivates[] activatesOn);
}
