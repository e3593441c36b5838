/*
 * What a SET statement changes: the schema, the path, the current path or a variable.
 */
namespace Parser.Db2;

internal enum SetType
{
    Invalid,
    CurrentPath,
    Path,
    Schema,
    VariableAssignment
}
