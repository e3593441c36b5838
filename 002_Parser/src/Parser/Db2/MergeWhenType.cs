/*
 * Whether a MERGE branch fires on matched or unmatched rows, where Matched is the zero default.
 */
namespace Parser.Db2;

internal enum MergeWhenType
{
    Matched,
    NotMatched
}
