/*
 * Whether a SET assignment targets a single item or a parenthesized list.
 */
namespace Parser.Db2;

internal enum SetAssignmentType
{
    Invalid,
    ParenthesizedList,
    Single
}
