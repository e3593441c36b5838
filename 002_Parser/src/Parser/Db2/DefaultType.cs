/*
 * Source of a column default, which is an expression or the current date, time or user.
 */
namespace Parser.Db2;

internal enum DefaultType
{
    Invalid,
    Date,
    Expression,
    Time,
    User
}
