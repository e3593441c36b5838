/*
 * What a DECLARE statement introduces, where Variable is the zero default, so an unset kind reads
 * as Variable.
 */
namespace Parser.Db2;

internal enum DeclareKind
{
    Variable,
    Condition,
    Handler,
    Cursor
}
