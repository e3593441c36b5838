/*
 * Whether a procedure is named by its specific name or by its standard name.
 */
namespace Parser.Db2;

internal enum ProcedureDesignatorType
{
    Invalid,
    SpecificProcedure,
    StandardProcedure
}
