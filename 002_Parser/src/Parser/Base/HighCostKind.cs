/*
 * The kinds of construct that an assessment counts as costly to migrate.
 */
namespace Parser.Base;

public enum HighCostKind
{
    Cursor,
    DynamicSql,
    Trigger,
    BulkOperation,
    GotoStatement,
    NestedBlock,
}
