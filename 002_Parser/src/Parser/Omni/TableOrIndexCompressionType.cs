/*
 * Lists the compression choices for a table or an index; zero is Invalid.
 */
namespace Parser.Omni;

public enum TableOrIndexCompressionType
{
    Invalid = 0,
    Compress = 1,
    CompressForAllOperations = 2,
    CompressForDirectLoadOperations = 3,
    CompressKeyOperations = 4,
    NoCompress = 5
}
