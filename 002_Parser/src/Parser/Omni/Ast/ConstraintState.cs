/*
 * Groups constraint state items into one node: the init setter links each non-null item back to
 * it, and AcceptChildren visits them in array order, skipping nulls, then calls the base
 * implementation.
 */
#nullable enable

using Parser.Base;

namespace Parser.Omni.Ast;

 public sealed class ConstraintState : AstNode
{
    private ConstraintStateItem[] akjq;

    public ConstraintState(TextRange textRange) : base(textRange)
    {
    }

    [Child]
    public ConstraintStateItem[] Items {
        get => this.akjq;
        init {
            this.akjq = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "ConstraintState";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor)
    {
        if (this.Items != null)
            foreach (var child in this.Items)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
