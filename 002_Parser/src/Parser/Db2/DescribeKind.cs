/*
 * Target of a DESCRIBE, where Output is zero, so an unset kind reads as Output.
 */
namespace Parser.Db2;

internal enum DescribeKind
{
    Output,
    Input,
    Table,
    Cursor,
    Procedure
}
