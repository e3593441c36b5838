/*
 * When a generated column value applies: ALWAYS or BY DEFAULT.
 */
namespace Parser.Db2;

internal enum GeneratedWhen
{
    Invalid,
    Always,
    ByDefault
}
