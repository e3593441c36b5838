/*
 * One parameter of a routine: name, data type, mode (Type), read-only flag and default value.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ParameterDeclaration(TextRange textRange) : AstNode(textRange)
{
    [Child] public Identifier? Name { get; init { field = value; value?.SetParentNode(this); } }

    [Child] public DataTypeDefinition? DataType { get; init { field = value; value?.SetParentNode(this); } }

    /// <summary>
    /// Unlike the init-only members, Type has a setter, so the parameter's mode can be changed
    /// after the node is built; it is a plain value that is never visited.
    /// </summary>
    public ParameterDeclarationType Type { get; set; }

    /// <summary>
    /// A plain flag, not a child, so AcceptChildren does not visit it.
    /// </summary>
    public bool ReadOnly { get; init; }

    [Child] public Expression? DefaultExpression { get; init { field = value; value?.SetParentNode(this); } }

    public override string NodeName => nameof(ParameterDeclaration);

    /// <summary>
    /// Children are visited as name, data type, then default value; Type and ReadOnly are not nodes
    /// and are skipped.
    /// </summary>
    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);
        if (DataType is not null)
            visitor.Visit(DataType);
        if (DefaultExpression is not null)
            visitor.Visit(DefaultExpression);

        base.AcceptChildren(ref visitor);
    }
}
