/*
 * Whether a table allows or disallows overflow, with Invalid as zero.
 */
namespace Parser.Db2;

internal enum OverflowType
{
    Invalid,
    AllowOverflow,
    DisallowOverflow
}
