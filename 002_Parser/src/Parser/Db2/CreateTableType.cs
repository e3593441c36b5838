/*
 * Form of a create-table statement: an element list, LIKE, OF a type, the result of a query, or a
 * staging table.
 */
namespace Parser.Db2;

internal enum CreateTableType
{
    Invalid,
    AsResultTable,
    ElementList,
    ForStagingTable,
    LikeObject,
    OfType
}
