/*
 * One constraint state item: a kind value plus an optional using-index clause. The clause is the
 * only child, so it alone is linked to this item and visited when present.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ConstraintStateItem : AstNode {
    private readonly ConstraintStateItemType akjr;
    private UsingIndexClause akjs;

    public ConstraintStateItem(TextRange textRange) : base(textRange) { }

    [Child]
    public UsingIndexClause? UsingIndexClause {
        get => akjs;
        init {
            akjs = value;
            value?.SetParentNode(this);
        }
    }

    /// <summary>
    /// The kind sits in a readonly field behind an init setter and is never visited.
    /// </summary>
    public ConstraintStateItemType Type {
        get => akjr;
        init => akjr = value;
    }

    public override string NodeName => "ConstraintStateItem";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (UsingIndexClause != null) visitor.Visit(UsingIndexClause);
        base.AcceptChildren(ref visitor);
    }
}
