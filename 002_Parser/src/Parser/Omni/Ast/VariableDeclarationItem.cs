/*
 * Node for one declared variable: a name, an optional data type and a default expression. Each is
 * attached to this node as parent when set and visited in that order.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class VariableDeclarationItem(TextRange textRange) : AstNode(textRange)
{
    [Child] public Identifier Name { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public DataTypeDefinition VarDataType { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Expression Default { get=>field; init{field = value; value?.SetParentNode(this);} }
    /// <summary>
    /// Nullable, so it can hold true, false or no value. Like the other non-node properties, it is
    /// never visited.
    /// </summary>
    public bool? NotNull { get; init; }
    public override string NodeName { get; } = nameof(VariableDeclarationItem).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);

        if (VarDataType is not null)
            visitor.Visit(VarDataType);

        if (Default is not null)
            visitor.Visit(Default);

        base.AcceptChildren(ref visitor);
    }
}
