/*
 * The kind of built-in object that an assessment found referenced.
 */
namespace Parser.Base;

public enum BuiltInKind
{
    Function,
    ParameterlessFunction,
    Procedure,
    Table,
    Type,
    Constant,
    Package,
    PackageMember,
}
