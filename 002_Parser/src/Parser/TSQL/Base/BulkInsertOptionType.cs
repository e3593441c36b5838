using Parser.Base;

namespace Parser.TSQL.Base;

/// <summary>
/// Specifies a option that used by bulk insert statement.
/// </summary>
public enum BulkInsertOptionType
{
    /// <summary>
    /// Specifies the number of rows in a batch.
    /// </summary>
    BatchSize,

    /// <summary>
    /// Specifies that all constraints (CHECK, FOREIGN KEY) on the target table or view must be checked during the bulk-import operation.
    /// </summary>
    CheckConstraints,

    /// <summary>
    /// Specifies the code page of the data in the data file.
    /// </summary>
    CodePage,

    /// <summary>
    /// Enables you to import different file types that use Unicode, native, or widechar storage.
    /// </summary>
    DataFileType,

    /// <summary>
    /// Specifies a data source name
    /// </summary>
    DataSource,

    /// <summary>
    /// An optional option provides the ability to specify a file (error_file_path), in which errors, found during execution of the BULK INSERT statement, are collected.
    /// </summary>
    ErrorFile,

    /// <summary>
    /// Used to specify the data source name (data_source_name) of an external data source where the error_file_path is located.
    /// </summary>
    ErrorFileDataSource,

    /// <summary>
    /// Specifies the number of the first row to import.
    /// </summary>
    FirstRow,

    /// <summary>
    /// Specifies that insert triggers defined on the destination table execute during the bulk-import operation.
    /// </summary>
    FireTriggers,

    /// <summary>
    /// Specifies the data source name of an external data source where the format file is located.
    /// </summary>
    FormatFileDataSource,

    /// <summary>
    /// Specifies the format of the data file, such as CSV.
    /// </summary>
    Format,

    /// <summary>
    /// Specifies that identity value(s) or values in the imported data file are to be used for the identity column.
    /// </summary>
    KeepIdentity,

    /// <summary>
    /// Specifies that empty columns should retain a null value during the bulk-import operation, instead of having any default values for the columns inserted.
    /// </summary>
    KeepNulls,

    /// <summary>
    /// Specifies the approximate number of kilobytes of data per batch as kilobytes_per_batch.
    /// </summary>
    KilobytesPerBatch,

    /// <summary>
    /// Specifies the number of the last row to import.
    /// </summary>
    LastRow,

    /// <summary>
    /// Specifies the maximum number of syntax errors, incorrectly formatted data, or multibyte-character-set (MBCS)-to-Unicode conversion errors that can occur before the BULK INSERT operation is canceled.
    /// </summary>
    MaxErrors,

    /// <summary>
    /// Specifies how the data in the data file is sorted.
    /// </summary>
    Order,

    /// <summary>
    /// Specifies the number of rows per batch  (rows_per_batch) of data in the data file.
    /// </summary>
    RowsPerBatch,

    /// <summary>
    /// Specifies that the table lock is acquired during the bulk-import operation.
    /// </summary>
    Tablock,

    /// <summary>
    /// Specifies the character or characters that will be used as the quote character in the CSV file.
    /// </summary>
    FieldQuote,

    /// <summary>
    /// Specifies a format file. 
    /// </summary>
    FormatFile,

    /// <summary>
    /// Specifies the field terminator to be used for char and widechar data files.
    /// </summary>
    FieldTerminator,

    /// <summary>
    /// Specifies the row terminator to be used for char and widechar data files.
    /// </summary>
    RowTerminator
}
