/*
 * Lists the condition information items a SIGNAL statement can set; None is zero, the default for
 * an item that was never assigned.
 */
namespace Parser.Omni;

public enum SignalConditionInformationItem
{
    None = 0,
    ClassOrigin = 1,
    SubclassOrigin = 2,
    ConstraintCatalog = 3,
    ConstraintSchema = 4,
    ConstraintName = 5,
    CatalogName = 6,
    SchemaName = 7,
    TableName = 8,
    ColumnName = 9,
    CursorName = 10,
    MessageText = 11,
    MysqlErrno = 12
}
