/*
 * Table-source node built from a name identifier and an alias identifier. Both are attached to
 * this node as parent when set and visited name first, alias second, skipping either when null.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class VariableTableSource(TextRange textRange) : AstNode(textRange)
{
    [Child] public Identifier Name { get=>field; init{field = value; value?.SetParentNode(this);} }
    [Child] public Identifier Alias { get=>field; init{field = value; value?.SetParentNode(this);} }
    public override string NodeName { get; } = nameof(VariableTableSource).ToUpper();

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Name is not null)
            visitor.Visit(Name);

        if (Alias is not null)
            visitor.Visit(Alias);

        base.AcceptChildren(ref visitor);
    }
}
