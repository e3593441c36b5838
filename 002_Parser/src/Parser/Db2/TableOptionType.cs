/*
 * Only the zero value Invalid is declared, so no other member can be named.
 */
namespace Parser.Db2;

internal enum TableOptionType
{
    Invalid
}
