/*
 * Direction of a routine parameter: IN, OUT or INOUT.
 */
namespace Parser.Db2;

internal enum ParameterDeclarationType
{
    Invalid,
    In,
    Out,
    InOut
}
