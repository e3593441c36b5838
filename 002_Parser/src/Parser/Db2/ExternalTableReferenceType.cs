/*
 * Whether an external table reference lists its columns or takes them LIKE another table.
 */
namespace Parser.Db2;

internal enum ExternalTableReferenceType
{
    Invalid,
    Columns,
    Like
}
