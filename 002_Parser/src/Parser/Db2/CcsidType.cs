/*
 * Encoding choice of a table's CCSID clause, ASCII or Unicode, with Invalid when unset.
 */
namespace Parser.Db2;

internal enum CcsidType
{
    Invalid,
    Ascii,
    Unicode
}
