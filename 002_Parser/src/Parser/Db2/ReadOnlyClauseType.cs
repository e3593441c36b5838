/*
 * Read-only clause of a query: FOR READ ONLY or FOR FETCH ONLY.
 */
namespace Parser.Db2;

internal enum ReadOnlyClauseType
{
    Invalid,
    ForFetchOnly,
    ForReadOnly
}
