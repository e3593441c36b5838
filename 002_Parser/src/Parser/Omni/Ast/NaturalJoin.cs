/*
 * Holds a join between two table references plus its join type. Unlike most nodes here, its
 * properties have public setters, so the tree can be rewritten after parsing.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class NaturalJoin : AstNode
{
    private TableJoinType joinType;

    private TableReference left;

    private TableReference right;

    public NaturalJoin(TextRange textRange) : base(textRange) { }

    public TableJoinType JoinType
    {
        get => joinType;
        set => joinType = value;
    }

    [Child]
    public TableReference Left
    {
        get => left;
        // Each assignment links the new reference to this node. A null leaves the slot empty and
        // links nothing.
        set
        {
            left = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public TableReference Right
    {
        get => right;
        set
        {
            right = value;
            value?.SetParentNode(this);
        }
    }

    public override string NodeName => nameof(NaturalJoin);

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (Left != null)
            visitor.Visit(Left);
        if (Right != null)
            visitor.Visit(Right);
        base.AcceptChildren(ref visitor);
    }
}
