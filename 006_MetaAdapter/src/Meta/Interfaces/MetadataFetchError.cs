/*
 * Records a failed metadata fetch: the stage, the table if any, and the exception, all set once
 * through NewError.
 */
#nullable enable
using Meta.Model;

namespace Meta.Interfaces;

public class MetadataFetchError {
    public MetadataFetchStage Stage {
        get;
        private set;
    }
    public Table? Table {
        get;
        private set;
    }

    public Exception? Exception {
        get;
        private set;
    }

    /// <summary>
    /// The only way to fill these fields, since their setters are private.
    /// </summary>
    public static MetadataFetchError NewError(MetadataFetchStage stage, Table? table, Exception? exception) {
        var result = new MetadataFetchError();
        result.Stage = stage;
        result.Table = table;
        result.Exception = exception;
        return result;
    }
}
