/*
 * Carries the settings for writing a table straight to folders: schema and table folders,
 * per-column LOB folders, and a row limit per file. All members are plain settable properties with
 * no checks, so unset values stay null.
 */
namespace Meta;

/// <summary>
///     Used to write directly to a given database table
/// </summary>
public class DirectTableWriterInfo
{
    public DirectTableWriterInfo()
    {
    }

    /// <summary>
    ///     Holds Meta folder to be saved the entire file into; should be a folder path suited for reuse in different data persistors
    /// </summary>
    public string? SchemaFolder { get; set; }

    public string? TableFolder { get; set; }

    public ColumnInfo[]? ColumnsInfo { get; set; }

    /// <summary>
    ///     Number of rows to write to file. If this value null or less than or equal to zero, no limit is applied.
    /// </summary>
    public long? FileRowLimit { get; set; }

    /// <summary>
    ///     Table column info, used to write to the direct to LOBs folders in the Direct Engine
    /// </summary>
    public class ColumnInfo
    {
        public ColumnInfo()
        {
        }

        public string? Name { get; set; }

        /// <summary>
        /// Index is a plain int, so it is 0 when never set.
        /// </summary>
        public int Index { get; set; }

        public string? LobFolder { get; set; }
    }
}
