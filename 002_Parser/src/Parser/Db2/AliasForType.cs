/*
 * Object kinds an alias can point at, which are module, sequence or table, with Invalid as the
 * zero default.
 */
namespace Parser.Db2;

internal enum AliasForType
{
    Invalid,
    Module,
    Sequence,
    Table
}
