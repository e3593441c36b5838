/*
 * Wraps a single identifier, the exposed fact column name, as an init-only child parented to this
 * node. The visitor receives that identifier when it is set, then the base class's children.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class BaseMeasClause : AstNode
{
    public BaseMeasClause(
        TextRange textRange) : base(textRange)
    {
    }

    [Child] public Identifier ExposedFactColumnName
    {
        get;
        init
        {
            field = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(BaseMeasClause);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (ExposedFactColumnName != null)
        {
            visitor.Visit(ExposedFactColumnName);
        }

        base.AcceptChildren(ref visitor);
    }
}
