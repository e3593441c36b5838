/*
 * One WHEN/THEN branch of a conditional insert: a condition expression and a list of insert items,
 * each linked back to this node and visited condition first.
 */
using Parser.Base;

namespace Parser.Omni.Ast;

public sealed class ConditionalInsertWhenThen : AstNode {
    private Expression akjf;
    private MultiTableInsertItem[] akjg;

    public ConditionalInsertWhenThen(TextRange textRange) : base(textRange) { }

    [Child]
    public Expression Condition {
        get => akjf;
        // This is a full setter, not init, so the condition can be replaced after construction;
        // each new non-null value is linked to this node.
        set {
            akjf = value;
            value?.SetParentNode(this);
        }
    }

    [Child]
    public MultiTableInsertItem[] Items {
        get => akjg;
        init {
            akjg = value;
            if (value != null) foreach (var item in value) item?.SetParentNode(this);
        }
    }

    public override string NodeName => "ConditionalInsertWhenThen";

    public override void AcceptChildren<TVisitor>(ref TVisitor visitor) {
        if (Condition != null) visitor.Visit(Condition);

        if (Items != null)
            foreach (var child in Items)
                if (child != null)
                    visitor.Visit(child);
        base.AcceptChildren(ref visitor);
    }
}
