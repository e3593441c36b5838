/*
 * Kinds of table reference in a FROM clause, from single names and joins to table functions,
 * nested tables and derived tables.
 */
namespace Parser.Db2;

internal enum TableReferenceType
{
    Invalid,
    AnalyzeTable,
    CollectionDerivedTable,
    DataChangeTable,
    ExternalTable,
    JoinedTable,
    NestedTable,
    OnlyTable,
    OuterTable,
    SingleName,
    TableFunction
}
