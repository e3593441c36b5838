/*
 * Lists the option names a bulk insert can carry, with implicit values from Invalid at 0 to
 * FieldTerminator at 23. The order is not alphabetical, and appending a new option leaves every
 * earlier value unchanged.
 */
namespace Parser.Omni
{
    public enum BulkInsertOptionType
    {
        Invalid,
        BatchSize,
        CheckConstraints,
        CodePage,
        DataFileType,
        DataSource,
        ErrorFile,
        ErrorFileDataSource,
        FirstRow,
        FireTriggers,
        FormatFileDataSource,
        KeepIdentity,
        KeepNulls,
        KilobytesPerBatch,
        LastRow,
        MaxErrors,
        Order,
        RowsPerBatch,
        RowTerminator,
        Tablock,
        Format,
        FieldQuote,
        FormatFile,
        FieldTerminator
    }
}
